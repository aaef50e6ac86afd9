' Handles the release of the mouse over the piece triangle34_1 on Panel1. A right click swaps it
' for triangle34_2. Otherwise the piece is tried against pieces already placed, in three ways in
' turn: an anchor on its left, then on its right, then below it. A later way runs only when the
' earlier ones found no anchor within 10 pixels. Each way checks the side codes left in couleur by
' couleur_triangle, reads the neighbour's number through chiffrage, then tests the other
' neighbours at exact offsets of 30 pixels across and 53 pixels down. A mismatch or an overlap
' sends the piece back to triangle34_2's position and stops. A success fills a new calculseul
' form, one row per touching side, and raises the placed-piece counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle34_1. e.button is 2 for the right button and 1 for the
    ''' left. Any other value skips both tests and goes straight to the placement checks. All
    ''' results go into form-level fields, so the flags below are reset before any search.
    ''' </summary>
    Private Sub triangle34_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_1.MouseUpEvent

        ' There is one calculseul variable per way of attaching. At most one form is created per
        ' release, because the second and third ways run only while the earlier ones left trg1
        ' (and trg2) at 0.
        Dim move As calculseul
        Dim move2 As calculseul
        Dim move3 As calculseul

        ' A right click swaps the visible piece for triangle34_2 and raises it above the other
        ' panel controls, without any placement check.
        If e.button = 2 Then
            triangle34_1.Visible = False
            triangle34_2.Visible = True
            triangle34_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Other buttons leave the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1..trg3 record which of the three anchor searches snapped the piece. trdN and trhN
        ' record whether the across and below neighbours matched for that way. All of them must
        ' start at 0 because these fields keep their values from the previous release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the values for this piece's own sides. chiffre1g is paired with a left
        ' neighbour's d value, chiffre1d with a right neighbour's g value, and chiffre1b with the
        ' h value of the piece 53 pixels below.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 2
        ' First way: look for a placed piece on the left. Candidate names run from triangle1_2 to
        ' triangle61_6, with even suffixes 2, 4 and 6 only. That makes 183 names, and each name is
        ' compared against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' A candidate name with no control on Panel1 is simply skipped. Names are unique,
                ' so at most one control matches per pass.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed pieces, and only those whose Top
                        ' is above socle1.Top minus one piece height. triangle34_1 is disabled on
                        ' a successful snap below, which is the same state these searches treat as
                        ' placed.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle". For
                            ' triangle12_4, couleur1 becomes "coul12_4d". couleur is read right
                            ' after couleur_triangle returns, so couleur1 must be set before the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' A drop is accepted within 10 pixels either way of the spot 30 pixels
                            ' right of ctrl. Example: ctrl at Left 100, Top 200, and the piece
                            ' dropped at Left 138, Top 195. Then 138 - 130 = 8 and 195 - 200 = -5,
                            ' both inside ±10, so it snaps. At Left 141 the gap is 11 and this
                            ' anchor is ignored.
                            If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left + 30) <= 10 And triangle34_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The left neighbour's d side must have code 1 or 4. Any other
                                ' code counts as a mismatch, and the piece is sent back at once
                                ' instead of trying the other ways.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and its result is taken from
                                    ' chiffred. So the name must be set before the call, and
                                    ' chiffred copied before the next chiffrage call overwrites
                                    ' it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact spot, so the later neighbour
                                    ' tests can compare with = instead of a tolerance.
                                    triangle34_1.Top = ctrl.Top
                                    triangle34_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. A later rejection
                                    ' after this point has to re-enable it, as the neighbour
                                    ' searches below do.
                                    triangle34_1.Enabled = False
                                    ' trg1 = 1 opens the neighbour searches and the exercise form
                                    ' for this way, and it blocks the second and third ways.
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to triangle34_2's
                                    ' position, the same fallback every rejection in this handler
                                    ' uses.
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left

                                    Exit Sub

                                End If
                            End If

                        End If
                    End If

                Next

            Next
        Next
        ' Once snapped, look for a placed piece exactly 30 pixels to the right at the same Top. No
        ' socle1 limit applies to this search.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The right neighbour faces this piece with its g side, so its "g"
                                ' code is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works here because the snap above put
                                ' triangle34_1 on whole grid offsets.
                                If triangle34_1.Left + 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                    ' The facing g side must have code 3 or 4. Its number goes to
                                    ' chiffre3g for the second row of the exercise.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must also undo the disable
                                        ' done by the snap. Otherwise the piece would stay marked
                                        ' as placed while sitting at the fallback position.
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' Then test the piece exactly 53 pixels below at the same Left. Its h side must carry code
        ' 2 or 4, and its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        triangle34_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not a snap happened. Names with odd suffixes 1, 3 and
        ' 5 are scanned, and any disabled one at exactly the piece's Top and Left rejects the
        ' drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle34_1 itself has an odd suffix and is disabled once snapped,
                            ' so without the name test every snap would find itself and be
                            ' rejected.
                            If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                triangle34_1.Enabled = True
                                triangle34_1.Top = triangle34_2.Top
                                triangle34_1.Left = triangle34_2.Left
                                triangle34_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' Build the exercise for a left-anchored snap. The first row pairs the left neighbour's d
        ' value with this piece's g value. Show is called before the texts are set, so the form
        ' appears and is then filled.
        If trg1 = 1 Then
            move = New calculseul
            move.Show()
            ' operation picks the sign. 1 adds in the order found, 2 and 4 put the larger value
            ' first, and 3 multiplies in a random order. Any other value leaves this row's texts
            ' unset. Example with chiffre2d = 5 and chiffre1g = 8: for 2 the row reads 8 - 5, for
            ' 1 it reads 5 + 8.
            If operation = 1 Then
                move.chiffre1.Text = chiffre2d
                move.chiffre2.Text = chiffre1g
                move.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On equal values the test is false, so this piece's own value goes first.
                If chiffre2d > chiffre1g Then
                    move.chiffre1.Text = chiffre2d
                    move.chiffre2.Text = chiffre1g
                Else
                    move.chiffre1.Text = chiffre1g
                    move.chiffre2.Text = chiffre2d
                End If
                move.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. Randomize reseeds from the system timer before
                ' each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    move.chiffre1.Text = chiffre2d
                    move.chiffre2.Text = chiffre1g
                Else
                    move.chiffre1.Text = chiffre1g
                    move.chiffre2.Text = chiffre2d
                End If
                move.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    move.chiffre1.Text = chiffre2d
                    move.chiffre2.Text = chiffre1g
                Else
                    move.chiffre1.Text = chiffre1g
                    move.chiffre2.Text = chiffre2d
                End If
                move.signe1.Text = ":"
            End If

            ' The second row is filled only if the right neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    move.chiffre3.Text = chiffre3g
                    move.chiffre4.Text = chiffre1d
                    move.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        move.chiffre3.Text = chiffre3g
                        move.chiffre4.Text = chiffre1d
                    Else
                        move.chiffre3.Text = chiffre1d
                        move.chiffre4.Text = chiffre3g
                    End If
                    move.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        move.chiffre3.Text = chiffre3g
                        move.chiffre4.Text = chiffre1d
                    Else
                        move.chiffre3.Text = chiffre1d
                        move.chiffre4.Text = chiffre3g
                    End If
                    move.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        move.chiffre3.Text = chiffre3g
                        move.chiffre4.Text = chiffre1d
                    Else
                        move.chiffre3.Text = chiffre1d
                        move.chiffre4.Text = chiffre3g
                    End If
                    move.signe2.Text = ":"
                End If


            End If
            ' The third row is filled only if the piece below matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    move.chiffre5.Text = chiffre4h
                    move.chiffre6.Text = chiffre1b
                    move.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        move.chiffre5.Text = chiffre4h
                        move.chiffre6.Text = chiffre1b
                    Else
                        move.chiffre5.Text = chiffre1b
                        move.chiffre6.Text = chiffre4h
                    End If
                    move.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        move.chiffre5.Text = chiffre4h
                        move.chiffre6.Text = chiffre1b
                    Else
                        move.chiffre5.Text = chiffre1b
                        move.chiffre6.Text = chiffre4h
                    End If
                    move.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        move.chiffre5.Text = chiffre4h
                        move.chiffre6.Text = chiffre1b
                    Else
                        move.chiffre5.Text = chiffre1b
                        move.chiffre6.Text = chiffre4h
                    End If
                    move.signe3.Text = ":"
                End If


            End If
            ' A row with no neighbour shows "/" in its operands and answer box, and the box is
            ' disabled, so only matched sides ask for an answer.
            If trd1 = 0 Then
                move.chiffre3.Text = "/"
                move.chiffre4.Text = "/"
                move.resultat2.Text = "/"
                move.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                move.chiffre5.Text = "/"
                move.chiffre6.Text = "/"
                move.resultat3.Text = "/"
                move.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box is disabled as well. With at least
            ' one more row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                move.total.Text = "/"
                move.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels next to each operand show nombrechiffre
            ' followed by " x". Rows 2 and 3 get them only when their neighbour matched, so "/"
            ' rows stay bare.
            If chiffremultiple = 1 Then
                move.m1.Text = nombrechiffre & " x"
                move.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    move.m3.Text = nombrechiffre & " x"
                    move.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    move.m5.Text = nombrechiffre & " x"
                    move.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        '---------------------


        If trg1 = 0 Then
            ' Second way, tried only when no left anchor was found: look for a placed piece to the
            ' right, which means the piece should sit 30 pixels left of it. The same 183
            ' even-suffix names and socle1 limit apply.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The right anchor faces this piece with its g side, so that
                                ' side's code is looked up.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 tolerance applies, now around ctrl.Left - 30.
                                ' Example: ctrl at Left 300 and the piece dropped at Left 265.
                                ' Then 265 - 270 = -5, which is inside, so the piece snaps to Left
                                ' 270.
                                If triangle34_1.Top - ctrl.Top <= 10 And triangle34_1.Top - ctrl.Top >= -10 And triangle34_1.Left - (ctrl.Left - 30) <= 10 And triangle34_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g side must have code 3 or 4. Its number goes
                                    ' to chiffre2g and is paired with chiffre1d in the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_1.Top = ctrl.Top
                                        triangle34_1.Left = ctrl.Left - 30
                                        triangle34_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler never
                                        ' sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next

                Next
            Next

            ' With a right anchor, the across neighbour is the piece exactly 30 pixels to the
            ' left. Its d side must have code 1 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The piece exactly 53 pixels below is tested as in the first way. Its h side must
            ' have code 2 or 4, and the result is kept in chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle34_1.Top + 53 = ctrl3.Top And triangle34_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is the same as in the first way. It also runs when no right
            ' anchor was found, and then tests the dropped position as it stands.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            ' Exercise for a right-anchored snap: the first row pairs chiffre2g with chiffre1d,
            ' the second pairs chiffre3d with chiffre1g, and the third pairs chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then
                move2 = New calculseul
                move2.Show()
                ' The operand order follows the same rules as the first way. Subtraction and
                ' division put the larger value first, and multiplication draws a random order.
                If operation = 1 Then
                    move2.chiffre1.Text = chiffre2g
                    move2.chiffre2.Text = chiffre1d
                    move2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        move2.chiffre1.Text = chiffre2g
                        move2.chiffre2.Text = chiffre1d
                    Else
                        move2.chiffre1.Text = chiffre1d
                        move2.chiffre2.Text = chiffre2g
                    End If
                    move2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        move2.chiffre1.Text = chiffre2g
                        move2.chiffre2.Text = chiffre1d
                    Else
                        move2.chiffre1.Text = chiffre1d
                        move2.chiffre2.Text = chiffre2g
                    End If
                    move2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        move2.chiffre1.Text = chiffre2g
                        move2.chiffre2.Text = chiffre1d
                    Else
                        move2.chiffre1.Text = chiffre1d
                        move2.chiffre2.Text = chiffre2g
                    End If
                    move2.signe1.Text = ":"
                End If

                ' The second row appears only when the left neighbour's d side matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        move2.chiffre3.Text = chiffre3d
                        move2.chiffre4.Text = chiffre1g
                        move2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            move2.chiffre3.Text = chiffre3d
                            move2.chiffre4.Text = chiffre1g
                        Else
                            move2.chiffre3.Text = chiffre1g
                            move2.chiffre4.Text = chiffre3d
                        End If
                        move2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            move2.chiffre3.Text = chiffre3d
                            move2.chiffre4.Text = chiffre1g
                        Else
                            move2.chiffre3.Text = chiffre1g
                            move2.chiffre4.Text = chiffre3d
                        End If
                        move2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            move2.chiffre3.Text = chiffre3d
                            move2.chiffre4.Text = chiffre1g
                        Else
                            move2.chiffre3.Text = chiffre1g
                            move2.chiffre4.Text = chiffre3d
                        End If
                        move2.signe2.Text = ":"
                    End If


                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        move2.chiffre5.Text = chiffre4h
                        move2.chiffre6.Text = chiffre1b
                        move2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            move2.chiffre5.Text = chiffre4h
                            move2.chiffre6.Text = chiffre1b
                        Else
                            move2.chiffre5.Text = chiffre1b
                            move2.chiffre6.Text = chiffre4h
                        End If
                        move2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            move2.chiffre5.Text = chiffre4h
                            move2.chiffre6.Text = chiffre1b
                        Else
                            move2.chiffre5.Text = chiffre1b
                            move2.chiffre6.Text = chiffre4h
                        End If
                        move2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            move2.chiffre5.Text = chiffre4h
                            move2.chiffre6.Text = chiffre1b
                        Else
                            move2.chiffre5.Text = chiffre1b
                            move2.chiffre6.Text = chiffre4h
                        End If
                        move2.signe3.Text = ":"
                    End If


                End If
                ' Unmatched rows and, when both are missing, the total box are blanked with "/"
                ' and disabled, exactly as in the first way.
                If trd2 = 0 Then
                    move2.chiffre3.Text = "/"
                    move2.chiffre4.Text = "/"
                    move2.resultat2.Text = "/"
                    move2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    move2.chiffre5.Text = "/"
                    move2.chiffre6.Text = "/"
                    move2.resultat3.Text = "/"
                    move2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    move2.total.Text = "/"
                    move2.total.Enabled = False
                End If
                ' These labels are set only when chiffremultiple is 1, following the same row
                ' rules as the first form.
                If chiffremultiple = 1 Then
                    move2.m1.Text = nombrechiffre & " x"
                    move2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        move2.m3.Text = nombrechiffre & " x"
                        move2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        move2.m5.Text = nombrechiffre & " x"
                        move2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        '-------------------------------------------

        If trg1 = 0 And trg2 = 0 Then
            ' Third way, only when neither across anchor was found: look for a placed piece below,
            ' which means the piece sits 53 pixels above it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor below faces this piece with its h side, so its "h"
                                ' code is looked up.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' triangle34_1.Top - ctrl.Top + 53 is the gap to the spot 53
                                ' pixels above ctrl. Example: ctrl at Top 400 and the piece
                                ' dropped at Top 350 gives 350 - 400 + 53 = 3, inside ±10, so the
                                ' piece snaps to Top 347. Left must also be within 10 of
                                ' ctrl.Left.
                                If triangle34_1.Top - ctrl.Top + 53 <= 10 And triangle34_1.Top - ctrl.Top + 53 >= -10 And triangle34_1.Left - ctrl.Left <= 10 And triangle34_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h side must have code 2 or 4. Its number goes
                                    ' to chiffre2h and is paired with chiffre1b in the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 pixels above the anchor
                                        ' and to the same Left, so the across tests that follow
                                        ' can use exact offsets.
                                        triangle34_1.Top = ctrl.Top - 53
                                        triangle34_1.Left = ctrl.Left
                                        triangle34_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_1.Top = triangle34_2.Top
                                        triangle34_1.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Across neighbours are checked on both sides at exact 30-pixel offsets. First the
            ' left piece is checked, whose d side must have code 1 or 4. Any mismatch re-enables
            ' the piece and sends it back.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle34_1.Left - 30 = ctrl2.Left And triangle34_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' Then the right piece is checked, whose g side must have code 3 or 4. A match also
            ' sets trd3 and keeps its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle34_1.Left + 30 = ctrl3.Left And triangle34_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_1.Top = triangle34_2.Top
                                            triangle34_1.Left = triangle34_2.Left
                                            triangle34_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check runs again. If no anchor below was found, it tests the
            ' unsnapped position before the final fallback.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle34_1.Top = ctrl4.Top And triangle34_1.Left = ctrl4.Left And ctrl4.Name <> "triangle34_1" Then
                                    triangle34_1.Enabled = True
                                    triangle34_1.Top = triangle34_2.Top
                                    triangle34_1.Left = triangle34_2.Left
                                    triangle34_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Exercise for a bottom-anchored snap: the first row pairs chiffre2h with chiffre1b.
            ' When trd3 is 1, the second row pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                move3 = New calculseul
                move3.Show()
                If operation = 1 Then
                    move3.chiffre1.Text = chiffre2h
                    move3.chiffre2.Text = chiffre1b
                    move3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        move3.chiffre1.Text = chiffre2h
                        move3.chiffre2.Text = chiffre1b
                    Else
                        move3.chiffre1.Text = chiffre1b
                        move3.chiffre2.Text = chiffre2h
                    End If
                    move3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        move3.chiffre1.Text = chiffre2h
                        move3.chiffre2.Text = chiffre1b
                    Else
                        move3.chiffre1.Text = chiffre1b
                        move3.chiffre2.Text = chiffre2h
                    End If
                    move3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        move3.chiffre1.Text = chiffre2h
                        move3.chiffre2.Text = chiffre1b
                    Else
                        move3.chiffre1.Text = chiffre1b
                        move3.chiffre2.Text = chiffre2h
                    End If
                    move3.signe1.Text = ":"
                End If

                ' The second row here reads chiffre3d and chiffre1g, whichever across match set
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        move3.chiffre3.Text = chiffre3d
                        move3.chiffre4.Text = chiffre1g
                        move3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            move3.chiffre3.Text = chiffre3d
                            move3.chiffre4.Text = chiffre1g
                        Else
                            move3.chiffre3.Text = chiffre1g
                            move3.chiffre4.Text = chiffre3d
                        End If
                        move3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            move3.chiffre3.Text = chiffre3d
                            move3.chiffre4.Text = chiffre1g
                        Else
                            move3.chiffre3.Text = chiffre1g
                            move3.chiffre4.Text = chiffre3d
                        End If
                        move3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            move3.chiffre3.Text = chiffre3d
                            move3.chiffre4.Text = chiffre1g
                        Else
                            move3.chiffre3.Text = chiffre1g
                            move3.chiffre4.Text = chiffre3d
                        End If
                        move3.signe2.Text = ":"
                    End If
                End If
                ' The third row follows trh3, using chiffre4h and chiffre1b like the other ways.
                If trh3 = 1 Then
                    If operation = 1 Then
                        move3.chiffre5.Text = chiffre4h
                        move3.chiffre6.Text = chiffre1b
                        move3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            move3.chiffre5.Text = chiffre4h
                            move3.chiffre6.Text = chiffre1b
                        Else
                            move3.chiffre5.Text = chiffre1b
                            move3.chiffre6.Text = chiffre4h
                        End If
                        move3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            move3.chiffre5.Text = chiffre4h
                            move3.chiffre6.Text = chiffre1b
                        Else
                            move3.chiffre5.Text = chiffre1b
                            move3.chiffre6.Text = chiffre4h
                        End If
                        move3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            move3.chiffre5.Text = chiffre4h
                            move3.chiffre6.Text = chiffre1b
                        Else
                            move3.chiffre5.Text = chiffre1b
                            move3.chiffre6.Text = chiffre4h
                        End If
                        move3.signe3.Text = ":"
                    End If

                End If
                ' Rows without a match are blanked and disabled. The total box closes only when
                ' both extra rows are empty.
                If trd3 = 0 Then
                    move3.chiffre3.Text = "/"
                    move3.chiffre4.Text = "/"
                    move3.resultat2.Text = "/"
                    move3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    move3.chiffre5.Text = "/"
                    move3.chiffre6.Text = "/"
                    move3.resultat3.Text = "/"
                    move3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    move3.total.Text = "/"
                    move3.total.Enabled = False
                End If
                ' This is the same m-label rule as in the other two forms.
                If chiffremultiple = 1 Then
                    move3.m1.Text = nombrechiffre & " x"
                    move3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        move3.m3.Text = nombrechiffre & " x"
                        move3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        move3.m5.Text = nombrechiffre & " x"
                        move3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any successful snap adds one to compteurtriangle and shows the new count in compteur. A
        ' rejection exits earlier and never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was within tolerance in any of the three ways, the piece returns to
        ' triangle34_2's position. No form is shown and the counter is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_1.Top = triangle34_2.Top
            triangle34_1.Left = triangle34_2.Left
        End If
    End Sub
End Class
