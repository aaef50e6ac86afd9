' Handles the release of the draggable piece triangle6_4 on the seul form: it tries to snap the
' piece next to a piece that is already placed, checks the touching sides of its other neighbours,
' and on success opens a calculseul form with one arithmetic row for each matched side. Three
' anchor attempts run in turn, against a placed piece at Left-30, at Left+30, or 53 px above. The
' flags trg1, trg2 and trg3 make a later attempt run only when the earlier ones found nothing.
' Each neighbour lookup rebuilds control names from loop counters and sets couleur1 or chiffre. It
' then calls couleur_triangle or chiffrage and reads the shared fields couleur, chiffred, chiffreg
' or chiffreb right after. A colour mismatch on a touching side, or an overlap with a placed
' piece, sends the piece back to triangle6_1's position and leaves the handler at once.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Within each attempt the order of steps matters.
    ''' The anchor scan moves the piece to its snapped position first. The neighbour scans that
    ''' follow compare exact coordinates against that snapped position, so they can only match after
    ''' the anchor step has moved the piece.
    ''' </summary>
    Private Sub triangle6_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_4.MouseUpEvent
        ' Right button hides this piece and shows triangle6_5 in its place. The right button exits
        ' here, so the placement check below does not run on a right release.
        If (e.button = 2) Then
            triangle6_4.Visible = False
            triangle6_5.Visible = True
            triangle6_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. Any button other than 1 or 2 falls
        ' through with _mouseDown unchanged and still runs every placement check below.
        If (e.button = 1) Then _mouseDown = False

        ' These flags are not declared in this handler, so they keep their values between
        ' releases. Resetting all nine here stops a previous drop's matches from carrying into
        ' this one. The trg flags record which anchor attempt succeeded; the trd and trh flags
        ' record which further neighbours matched within that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers on this piece's own sides. chiffre1g is always paired with
        ' the number read from a neighbour at Left-30, chiffre1d with one at Left+30, and
        ' chiffre1h with one 53 px above. They are set before any scan so that every branch below
        ' can use them.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 5
        ' Candidate anchors are named triangle1_1 to triangle61_5 with odd suffixes only (1, 3,
        ' 5), which gives 183 names. Each name is matched by a full pass over Panel1.Controls. A
        ' name with no control on the panel is skipped without effect.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Only pieces that are already placed (disabled) can serve as anchors. The
                        ' check also requires the dropped piece to be higher than socle1.Top minus
                        ' one piece height. A drop at or below that line never anchors in any
                        ' attempt, and the handler ends by returning the piece to triangle6_1's
                        ' position.
                        If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character prefix "triangle", and
                            ' the length 12 takes whatever remains. For example, triangle12_3
                            ' gives coul12_3d. The trailing letter selects which side of the
                            ' anchor is queried.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle runs for every disabled candidate, before the
                            ' distance test. The lines after it read the shared field couleur.
                            couleur_triangle()

                            ' The drop counts as touching when the piece is within 10 px,
                            ' inclusive, of the spot 30 px right of the anchor on the same Top.
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 136, Top
                            ' 195 give 136-130 = 6 and 195-200 = -5. Both are inside the range, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left + 30) <= 10 And triangle6_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour values 3 and 4 accept this side. Value 4 is also accepted
                                ' by every other side test below (2 or 4, 1 or 4), so it matches
                                ' whichever side it is on.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage receives the same coul name and its result is read
                                    ' from chiffred. That value is kept in chiffre2d for the first
                                    ' calculation row built further down.
                                    chiffre2d = chiffred
                                    triangle6_4.Top = ctrl.Top
                                    triangle6_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' this handler applies to other pieces when looking for
                                    ' anchors and neighbours.
                                    triangle6_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' An anchor that touches but has the wrong colour sends the
                                    ' piece to triangle6_1's position and leaves at once. The
                                    ' other two anchor directions are therefore not tried for this
                                    ' drop.
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next

        ' Runs only after the anchor at Left-30 has snapped the piece. Positions now come from the
        ' snap, so exact equality is used here instead of the 10 px tolerance.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then

                                ' This queries the g side of a piece that may sit to the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle()

                                ' Exact match means the neighbour sits 30 px to the right on the
                                ' same row as the snapped piece.
                                If triangle6_4.Left + 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then

                                    ' Colours 2 or 4 accept this side, and its number goes to
                                    ' chiffre3g for the second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece is sent back. It is also
                                        ' re-enabled here, unlike in the anchor failure path,
                                        ' because the anchor step has already disabled it;
                                        ' otherwise it would remain marked as placed at the return
                                        ' spot.
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next
            Next

        End If

        '-----------------triangle hautdroit--------
        If trg1 = 1 Then

            ' The same pattern is used for a piece directly above: 53 px higher on the same Left,
            ' side b, colours 1 or 4. The number is stored in chiffre4b for the third row.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                couleur_triangle()

                                ' Example: a piece snapped at Top 253, Left 130 matches a placed
                                ' piece at Top 200, Left 130.
                                If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else

                                        ' Same rollback as the other neighbour failure: the piece
                                        ' returns to the start spot, is enabled again, and no
                                        ' calculation form is opened.
                                        triangle6_4.Top = triangle6_1.Top

                                        triangle6_4.Left = triangle6_1.Left

                                        triangle6_4.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next ctrl3
                Next
            Next

        End If
        ' This is the overlap guard. Placed pieces with even suffixes (_2, _4, _6, which includes
        ' this piece) must not sit at exactly this position, or the drop is undone. The guard runs
        ' even when no anchor was found, but then it only fires on an exact coordinate match.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself. After a snap it is disabled
                            ' and at this very position, so without the test it would always match
                            ' itself.
                            If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle6_4") Then
                                triangle6_4.Enabled = True
                                triangle6_4.Top = triangle6_1.Top
                                triangle6_4.Left = triangle6_1.Left
                                triangle6_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next ctrl4
            Next
        Next
        ' Only a successful anchor opens the calculation form. A new calculseul instance is
        ' created for each accepted drop and is filled through its controls right after Show.
        If trg1 = 1 Then

            Dim calculi As New calculseul
            calculi.Show()
            ' This handler sets Timer2 and valide.Text but never reads them back.
            Timer2.Enabled = True

            valide.Text = "1"
            ' Row 1 always pairs the anchor's number with this piece's side that touches it.
            ' Addition keeps the anchor's number first.
            If operation = 1 Then

                calculi.chiffre1.Text = chiffre2d
                calculi.chiffre2.Text = chiffre1g
                calculi.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' Subtraction puts the larger value first. Example: chiffre2d 3 and chiffre1g 8
                ' give 3 > 8 false, so the row reads 8 - 3. Equal values take the Else branch,
                ' which produces the same row either way.
                If chiffre2d > chiffre1g Then
                    calculi.chiffre1.Text = chiffre2d
                    calculi.chiffre2.Text = chiffre1g
                Else
                    calculi.chiffre1.Text = chiffre1g
                    calculi.chiffre2.Text = chiffre2d
                End If
                calculi.signe1.Text = "-"
            ElseIf operation = 3 Then


                ' Randomize reseeds the generator, then Int(2 * Rnd() + 1) gives 1 or 2, because
                ' Rnd returns values from 0 up to but not including 1. For example, Rnd 0.7 gives
                ' Int(2.4) = 2, which puts this piece's own number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculi.chiffre1.Text = chiffre2d
                    calculi.chiffre2.Text = chiffre1g
                Else
                    calculi.chiffre1.Text = chiffre1g
                    calculi.chiffre2.Text = chiffre2d
                End If
                calculi.signe1.Text = "x"
            ElseIf operation = 4 Then


                ' Division orders the pair like subtraction, larger first, so 8 and 2 read 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculi.chiffre1.Text = chiffre2d
                    calculi.chiffre2.Text = chiffre1g
                Else
                    calculi.chiffre1.Text = chiffre1g
                    calculi.chiffre2.Text = chiffre2d
                End If
                calculi.signe1.Text = ":"
            End If
            '--------------ligne du bas
            If trd1 = 1 Then


                ' The second row is filled only when the Left+30 neighbour matched. It uses the
                ' same per-operation ordering as row 1, here between chiffre3g and chiffre1d.
                If operation = 1 Then

                    calculi.chiffre3.Text = chiffre3g
                    calculi.chiffre4.Text = chiffre1d
                    calculi.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculi.chiffre3.Text = chiffre3g
                        calculi.chiffre4.Text = chiffre1d

                    Else
                        calculi.chiffre3.Text = chiffre1d
                        calculi.chiffre4.Text = chiffre3g

                    End If

                    calculi.signe2.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculi.chiffre3.Text = chiffre3g
                        calculi.chiffre4.Text = chiffre1d
                    Else
                        calculi.chiffre3.Text = chiffre1d
                        calculi.chiffre4.Text = chiffre3g
                    End If


                    calculi.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculi.chiffre3.Text = chiffre3g
                        calculi.chiffre4.Text = chiffre1d

                    Else
                        calculi.chiffre3.Text = chiffre1d
                        calculi.chiffre4.Text = chiffre3g

                    End If


                    calculi.signe2.Text = ":"
                End If

            End If
            '--------ligne de droit

            If trh1 = 1 Then

                ' The third row, for the piece above, pairs chiffre4b with chiffre1h under the
                ' same ordering rules.
                If operation = 1 Then

                    calculi.chiffre5.Text = chiffre4b
                    calculi.chiffre6.Text = chiffre1h

                    calculi.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculi.chiffre5.Text = chiffre4b
                        calculi.chiffre6.Text = chiffre1h

                    Else
                        calculi.chiffre5.Text = chiffre1h
                        calculi.chiffre6.Text = chiffre4b

                    End If


                    calculi.signe3.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculi.chiffre5.Text = chiffre4b
                        calculi.chiffre6.Text = chiffre1h
                    Else
                        calculi.chiffre5.Text = chiffre1h
                        calculi.chiffre6.Text = chiffre4b
                    End If


                    calculi.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                        calculi.chiffre5.Text = chiffre4b
                        calculi.chiffre6.Text = chiffre1h

                    Else
                        calculi.chiffre5.Text = chiffre1h
                        calculi.chiffre6.Text = chiffre4b

                    End If


                    calculi.signe3.Text = ":"
                End If
            End If


            ' Unmatched rows are marked with "/" and their result box is disabled, so only sides
            ' that actually touched a neighbour are asked for.
            If trd1 = 0 Then
                calculi.chiffre3.Text = "/"
                calculi.chiffre4.Text = "/"

                calculi.resultat2.Text = "/"

                calculi.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculi.chiffre5.Text = "/"
                calculi.chiffre6.Text = "/"

                calculi.resultat3.Text = "/"
                calculi.resultat3.Enabled = False
            End If
            ' When only the anchor row exists, total is disabled as well. With at least one
            ' further row, the total box stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculi.total.Text = "/"
                calculi.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of every filled row gets a label built from
            ' nombrechiffre; for example, 3 gives "3 x". Rows marked "/" keep their labels as they
            ' were.
            If chiffremultiple = 1 Then
                calculi.m1.Text = nombrechiffre & " x"
                calculi.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculi.m3.Text = nombrechiffre & " x"
                    calculi.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculi.m5.Text = nombrechiffre & " x"
                    calculi.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If
        '--------------------------------- triangle gauche
        If trg1 = 0 Then



            ' The second attempt is reached only when the first found no anchor. The placed piece
            ' must now be to the right, and the drop is tested within 10 px of ctrl.Left - 30.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is queried here, so colours 2 or 4 accept
                                ' it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 178,
                                ' Top 108 give 178-170 = 8 and 8. Both are inside the range, so
                                ' the piece snaps to Left 170, Top 100.
                                If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left - 30) <= 10 And triangle6_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_4.Top = ctrl.Top
                                        triangle6_4.Left = ctrl.Left - 30
                                        triangle6_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' clears it, so it stays 1 across later drops.
                                        gauche = 1

                                    Else
                                        triangle6_4.Top = triangle6_1.Top

                                        triangle6_4.Left = triangle6_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl

                Next
            Next
            ' This checks the other horizontal neighbour, now at Left-30. It uses that neighbour's
            ' d side with colours 3 or 4 and stores the number in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next

            End If

            '-----------------triangle hautdroit--------
            If trg2 = 1 Then

                ' The check for the piece above at Top-53 is identical to the first attempt's and
                ' fills chiffre4b and trh2.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                    couleur_triangle()

                                    If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else

                                            triangle6_4.Top = triangle6_1.Top

                                            triangle6_4.Left = triangle6_1.Left

                                            triangle6_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next
                Next


            End If

            ' The same overlap guard runs again here, because the piece may have snapped to a new
            ' position in this attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then

                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle6_4") Then
                                    triangle6_4.Enabled = True

                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next
            ' The form is built as in the first attempt, but row 1 pairs the anchor's chiffre2g
            ' with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculi As New calculseul
                calculi.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calculi.chiffre1.Text = chiffre2g
                    calculi.chiffre2.Text = chiffre1d
                    calculi.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2g > chiffre1d Then
                        calculi.chiffre1.Text = chiffre2g
                        calculi.chiffre2.Text = chiffre1d
                    Else
                        calculi.chiffre1.Text = chiffre1d
                        calculi.chiffre2.Text = chiffre2g
                    End If
                    calculi.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculi.chiffre1.Text = chiffre2g
                        calculi.chiffre2.Text = chiffre1d
                    Else
                        calculi.chiffre1.Text = chiffre1d
                        calculi.chiffre2.Text = chiffre2g
                    End If
                    calculi.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        calculi.chiffre1.Text = chiffre2g
                        calculi.chiffre2.Text = chiffre1d
                    Else
                        calculi.chiffre1.Text = chiffre1d
                        calculi.chiffre2.Text = chiffre2g
                    End If
                    calculi.signe1.Text = ":"
                End If

                If trd2 = 1 Then


                    ' Row 2 here uses the Left-30 neighbour, with chiffre3d ordered against
                    ' chiffre1g.
                    If operation = 1 Then

                        calculi.chiffre3.Text = chiffre3d
                        calculi.chiffre4.Text = chiffre1g
                        calculi.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g

                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d

                        End If

                        calculi.signe2.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g
                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d
                        End If


                        calculi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g

                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d

                        End If


                        calculi.signe2.Text = ":"
                    End If

                End If


                '--------------------------------
                If trh2 = 1 Then

                    ' Row 3 is filled the same way as in the first attempt, because the piece
                    ' above is found the same way.
                    If operation = 1 Then

                        calculi.chiffre5.Text = chiffre4b
                        calculi.chiffre6.Text = chiffre1h

                        calculi.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculi.chiffre5.Text = chiffre4b
                            calculi.chiffre6.Text = chiffre1h

                        Else
                            calculi.chiffre5.Text = chiffre1h
                            calculi.chiffre6.Text = chiffre4b

                        End If


                        calculi.signe3.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculi.chiffre5.Text = chiffre4b
                            calculi.chiffre6.Text = chiffre1h
                        Else
                            calculi.chiffre5.Text = chiffre1h
                            calculi.chiffre6.Text = chiffre4b
                        End If


                        calculi.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then
                            calculi.chiffre5.Text = chiffre4b
                            calculi.chiffre6.Text = chiffre1h

                        Else
                            calculi.chiffre5.Text = chiffre1h
                            calculi.chiffre6.Text = chiffre4b

                        End If


                        calculi.signe3.Text = ":"
                    End If

                End If
                '-------------------------
                If trd2 = 0 Then
                    ' Missing rows are blanked exactly as in the first attempt.
                    calculi.chiffre3.Text = "/"
                    calculi.chiffre4.Text = "/"

                    calculi.resultat2.Text = "/"

                    calculi.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculi.chiffre5.Text = "/"
                    calculi.chiffre6.Text = "/"

                    calculi.resultat3.Text = "/"
                    calculi.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculi.total.Text = "/"
                    calculi.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculi.m1.Text = nombrechiffre & " x"
                    calculi.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculi.m3.Text = nombrechiffre & " x"
                        calculi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculi.m5.Text = nombrechiffre & " x"
                        calculi.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' The third attempt runs only when neither horizontal anchor was found. The placed piece
        ' must be about 53 px above the drop, and its b side is used.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The tolerance is 10 px around Top = ctrl.Top + 53 and Left =
                                ' ctrl.Left. Example: an anchor at Top 100, Left 60 and a drop at
                                ' Top 150, Left 64 give 150-100-53 = -3 and 4. Both are inside the
                                ' range, so the piece snaps to Top 153, Left 60.
                                If triangle6_4.Top - ctrl.Top - 53 <= 10 And triangle6_4.Top - ctrl.Top - 53 >= -10 And triangle6_4.Left - ctrl.Left <= 10 And triangle6_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_4.Top = ctrl.Top + 53
                                        triangle6_4.Left = ctrl.Left
                                        triangle6_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle6_4.Top = triangle6_1.Top

                                        triangle6_4.Left = triangle6_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl

                Next
            Next

            '-----------------triangle gauche--------
            If trg3 = 1 Then



                ' Both horizontal neighbours are now the further checks. The Left-30 neighbour
                ' uses side d with colours 3 or 4 and stores into chiffre3d; the Left+30 neighbour
                ' follows below.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next

            End If

            '-----------------triangle hautdroit--------
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then

                                    ' The Left+30 neighbour's g side is checked with colours 2 or
                                    ' 4. Its number goes to chiffre4g and sets trh3, so in this
                                    ' attempt row 3 holds a horizontal pair, not a vertical one.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle6_4.Left + 30 = ctrl3.Left And triangle6_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle6_4.Top = triangle6_1.Top

                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next


            End If

            ' The overlap guard is repeated for the position chosen by this attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And (ctrl4.Name <> "triangle6_4") Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next
            ' Row 1 pairs chiffre2b from the piece above with chiffre1h. Row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d, each using the same
            ' ordering rules as before.
            If trg3 = 1 Then

                Dim calculi As New calculseul
                calculi.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calculi.chiffre1.Text = chiffre2b
                    calculi.chiffre2.Text = chiffre1h
                    calculi.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2b > chiffre1h Then
                        calculi.chiffre1.Text = chiffre2b
                        calculi.chiffre2.Text = chiffre1h
                    Else
                        calculi.chiffre1.Text = chiffre1h
                        calculi.chiffre2.Text = chiffre2b
                    End If
                    calculi.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculi.chiffre1.Text = chiffre2b
                        calculi.chiffre2.Text = chiffre1h
                    Else
                        calculi.chiffre1.Text = chiffre1h
                        calculi.chiffre2.Text = chiffre2b
                    End If
                    calculi.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                        calculi.chiffre1.Text = chiffre2b
                        calculi.chiffre2.Text = chiffre1h
                    Else
                        calculi.chiffre1.Text = chiffre1h
                        calculi.chiffre2.Text = chiffre2b
                    End If
                    calculi.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then

                        calculi.chiffre3.Text = chiffre3d
                        calculi.chiffre4.Text = chiffre1g
                        calculi.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g

                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d

                        End If

                        calculi.signe2.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g
                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d
                        End If


                        calculi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculi.chiffre3.Text = chiffre3d
                            calculi.chiffre4.Text = chiffre1g

                        Else
                            calculi.chiffre3.Text = chiffre1g
                            calculi.chiffre4.Text = chiffre3d

                        End If


                        calculi.signe2.Text = ":"
                    End If

                End If


                '--------------------------------
                If trh3 = 1 Then

                    If operation = 1 Then

                        calculi.chiffre5.Text = chiffre4g
                        calculi.chiffre6.Text = chiffre1d

                        calculi.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calculi.chiffre5.Text = chiffre4g
                            calculi.chiffre6.Text = chiffre1d

                        Else
                            calculi.chiffre5.Text = chiffre1d
                            calculi.chiffre6.Text = chiffre4g

                        End If


                        calculi.signe3.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculi.chiffre5.Text = chiffre4g
                            calculi.chiffre6.Text = chiffre1d
                        Else
                            calculi.chiffre5.Text = chiffre1d
                            calculi.chiffre6.Text = chiffre4g
                        End If


                        calculi.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                            calculi.chiffre5.Text = chiffre4g
                            calculi.chiffre6.Text = chiffre1d

                        Else
                            calculi.chiffre5.Text = chiffre1d
                            calculi.chiffre6.Text = chiffre4g

                        End If


                        calculi.signe3.Text = ":"
                    End If

                End If
                '-------------------------
                If trd3 = 0 Then
                    ' Missing rows are blanked as in the two earlier attempts.
                    calculi.chiffre3.Text = "/"
                    calculi.chiffre4.Text = "/"

                    calculi.resultat2.Text = "/"

                    calculi.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculi.chiffre5.Text = "/"
                    calculi.chiffre6.Text = "/"

                    calculi.resultat3.Text = "/"
                    calculi.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculi.total.Text = "/"
                    calculi.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculi.m1.Text = nombrechiffre & " x"
                    calculi.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculi.m3.Text = nombrechiffre & " x"
                        calculi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculi.m5.Text = nombrechiffre & " x"
                        calculi.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If

        End If

        ' No anchor was found in any direction, so the piece returns to triangle6_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_4.Top = triangle6_1.Top

            triangle6_4.Left = triangle6_1.Left

        End If

        '------compteur triangle

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once for each accepted drop, whichever attempt succeeded. Every
            ' failure path that follows a snap leaves the handler before this point, and at most
            ' one trg flag can be 1 because each later attempt runs only while the earlier flags
            ' are 0.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
    End Sub


End Class
