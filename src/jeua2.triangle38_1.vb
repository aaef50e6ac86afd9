' Handles a mouse release on one draggable triangle piece, triangle38_1, on a form where placed
' pieces sit in Panel1. It tries three placements in a fixed order: right of a placed anchor, then
' left of one, then above one. Each later placement runs only when the earlier ones did not snap.
' For each placement it snaps within a tolerance and checks colours against the anchor and the
' neighbours the piece would touch. It then rejects an overlap with a placed odd-rank piece, fills
' a new calculseul window with number pairs and the sign chosen by operation, and adds one to the
' on-screen counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle38_1. After a left release it tries to snap the
    ''' piece beside, or above, a placed piece, checks edge colours against every neighbour it would
    ''' touch, then opens one calculation window and counts the piece. A colour mismatch or an
    ''' overlap sends the piece back to triangle38_2's position and leaves the counter unchanged.
    ''' </summary>
    Private Sub triangle38_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_1.MouseUpEvent
        ' The right button swaps the visible control for triangle38_2, and the placement checks
        ' below do not run afterwards.
        If e.button = 2 Then
            triangle38_1.Visible = False
            triangle38_2.Visible = True
            ' BringToFront draws triangle38_2 above any sibling control that overlaps it, so the
            ' swapped-in piece is not hidden behind others.
            triangle38_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2 keeps
        ' the flag as it was but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags restart at 0 on each release, so a placement found on an earlier release
        ' cannot open a window or bump the counter now. trg, trd and trh mark the anchor, side
        ' neighbour and lower neighbour, with suffix 1, 2 or 3 for the right, left or top
        ' placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers for its g, d and b sides. Each one is later paired
        ' with the number read from whichever touching side of a neighbour faces it.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 8

        'verification de triangle gauche

        For a = 1 To 61  'ranger par colonne
            For b = 2 To 6 Step 2  ' le 3eme rang
                ' b takes only the values 2, 4 and 6, so anchors are the even-rank pieces, for
                ' example "triangle12_4". Odd ranks are examined separately in the overlap scan.
                triangle = "triangle" & a & "_" & b


                ' Every control in Panel1 is compared against each of the 61 × 3 candidate names.
                ' The work grows with both the name grid and the number of controls.
                For Each ctrl In Me.Panel1.Controls

                    ' An anchor must carry the exact candidate name, be disabled (the mark this
                    ' handler gives a placed piece), and have its Top above socle1.Top minus
                    ' triangle1_1's height. Pieces lower than that line are never snapped to.
                    If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from character 9 drops the eight-letter "triangle" prefix.
                        ' "triangle12_4" becomes "coul12_4d", the key for that anchor's d side.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur1 is set just before this call and couleur is tested right after
                        ' it, so these two shared fields carry the call's input and result.
                        couleur_triangle()


                        ' The target point is 30 to the right of the anchor at the same Top, with
                        ' ±10 allowed on each axis. Anchor at Left 100, Top 200 and piece at Left
                        ' 137, Top 195 give offsets 7 and −5, so the piece snaps.
                        If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And triangle38_1.Left - (ctrl.Left + 30) <= 10 And triangle38_1.Left - (ctrl.Left + 30) >= -10 Then


                            ' Only colour values 1 and 4 accept a piece on the anchor's d side.
                            ' Any other value sends the piece back and ends the handler.
                            If couleur = 1 Or couleur = 4 Then
                                ' chiffre uses the same key as couleur1. The number chiffrage
                                ' produces is read from chiffred and kept as chiffre2d for the
                                ' first row of the window.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()

                                chiffre2d = chiffred
                                ' The snap sets the exact position, which the neighbour scans then
                                ' compare with strict equality. Disabling the piece marks it as
                                ' placed for every later scan, which is why the overlap scan must
                                ' exclude its own name.
                                triangle38_1.Top = ctrl.Top
                                triangle38_1.Left = ctrl.Left + 30

                                triangle38_1.Enabled = False
                                trg1 = 1

                            Else
                                ' On a mismatch the piece goes back to triangle38_2's position and
                                ' the handler stops before any window or counter update. Enabled
                                ' is left as it was here.
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.Left = triangle38_2.Left
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next

        'verification de triangle 2
        If trg1 = 1 Then
            ' The neighbour scans run only after a snap, because they compare exact positions that
            ' exist only once the piece has been aligned.
            For c = 1 To 61  'ranger par colonne
                For d = 2 To 6 Step 2  ' le rang
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls


                        ' Unlike the anchor scan, neighbours are not limited by the socle1 line.
                        ' Any disabled even-rank piece at the right spot counts.
                        If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()


                            ' A neighbour directly to the right sits at Left + 30 with the same
                            ' Top. A piece snapped to Left 130, Top 200 matches a neighbour at
                            ' Left 160, Top 200.
                            If triangle38_1.Left + 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then


                                ' The right neighbour's g side must have colour 3 or 4. Otherwise
                                ' the piece is undone: its position is restored and it is
                                ' re-enabled, since the snap had disabled it.
                                If (couleur = 3 Or couleur = 4) Then



                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()

                                    ' chiffre3g is paired later with this piece's d number
                                    ' (chiffre1d) in the second row of the window.
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else

                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    ' Re-enabling matters because the snap disabled the piece.
                                    ' Left disabled, it would look placed to every later scan and
                                    ' could not be dragged again.
                                    triangle38_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl2
                Next
            Next
        End If

        If trg1 = 1 Then
            For f = 1 To 61  'ranger par colonne
                For g = 2 To 6 Step 2  ' le rang
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()


                            ' A neighbour directly below sits at Top + 53 with the same Left. Its
                            ' h side is tested with colour 2 or 4.
                            If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.Left = ctrl3.Left Then

                                If (couleur = 2 Or couleur = 4) Then


                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()

                                    ' chiffre4h feeds the third row, paired with this piece's b
                                    ' number chiffre1b.
                                    chiffre4h = chiffreh

                                    trh1 = 1

                                Else

                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    triangle38_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl3

                Next

            Next

        End If


        'desactiver la pièce
        'disparition de la case de droite
        For h = 1 To 61  'ranger par colonne
            ' This scan looks at odd ranks 1, 3 and 5. Any placed piece of those ranks at exactly
            ' the same Top and Left means the spot is taken.
            For i = 1 To 5 Step 2  ' le 2eme rang
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then


                        ' The name check keeps the piece from matching itself: triangle38_1 is an
                        ' odd-rank name and is disabled after a snap.
                        If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                            ' An occupied spot undoes the placement and exits before the window
                            ' opens. The counter therefore stays unchanged even though colours
                            ' matched.
                            triangle38_1.Enabled = True
                            triangle38_1.Top = triangle38_2.Top
                            triangle38_1.Left = triangle38_2.Left
                            triangle38_1.Enabled = True
                            Exit Sub
                        End If

                    End If

                Next

            Next

        Next

        If trg1 = 1 Then
            ' A new calculseul instance is created for each accepted placement. Form.Show is
            ' modeless and returns at once, so the fields below are filled on a window already on
            ' screen.
            Dim jeua22 As New calculseul
            jeua22.Show()

            If operation = 1 Then

                ' Addition keeps a fixed order: the anchor's number first, then this piece's g
                ' number.
                jeua22.chiffre1.Text = chiffre2d
                jeua22.chiffre2.Text = chiffre1g
                jeua22.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first by the > comparison. With chiffre2d 3
                ' and chiffre1g 9 the row reads 9 - 3.
                If chiffre2d > chiffre1g Then

                    jeua22.chiffre1.Text = chiffre2d
                    jeua22.chiffre2.Text = chiffre1g
                Else
                    jeua22.chiffre1.Text = chiffre1g
                    jeua22.chiffre2.Text = chiffre2d
                End If
                jeua22.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(Rnd() * 2 + 1) is 1
                ' or 2. The operand order for multiplication is then picked at random.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then

                    jeua22.chiffre1.Text = chiffre2d
                    jeua22.chiffre2.Text = chiffre1g
                Else

                    jeua22.chiffre1.Text = chiffre1g
                    jeua22.chiffre2.Text = chiffre2d

                End If

                'en multiplication
                jeua22.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger value first, the same way as subtraction. An
                ' operation value outside 1 to 4 leaves the row and its sign as the window created
                ' them.
                If chiffre2d > chiffre1g Then
                    jeua22.chiffre1.Text = chiffre2d
                    jeua22.chiffre2.Text = chiffre1g
                Else
                    jeua22.chiffre1.Text = chiffre1g
                    jeua22.chiffre2.Text = chiffre2d

                End If

                'en division

                jeua22.signe1.Text = ":"


            End If


            ' The second row is filled only when the right neighbour matched. Otherwise it
            ' receives the placeholders set further down.
            If trd1 = 1 Then

                If operation = 1 Then

                    ' For addition the right neighbour's g number comes first and this piece's d
                    ' number second.
                    jeua22.chiffre3.Text = chiffre3g
                    jeua22.chiffre4.Text = chiffre1d
                    jeua22.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        jeua22.chiffre3.Text = chiffre3g
                        jeua22.chiffre4.Text = chiffre1d
                    Else
                        jeua22.chiffre3.Text = chiffre1d
                        jeua22.chiffre4.Text = chiffre3g
                    End If
                    jeua22.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        jeua22.chiffre3.Text = chiffre3g
                        jeua22.chiffre4.Text = chiffre1d
                    Else
                        jeua22.chiffre3.Text = chiffre1d
                        jeua22.chiffre4.Text = chiffre3g
                    End If
                    'en multiplication
                    jeua22.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        jeua22.chiffre3.Text = chiffre3g
                        jeua22.chiffre4.Text = chiffre1d
                    Else
                        jeua22.chiffre3.Text = chiffre1d
                        jeua22.chiffre4.Text = chiffre3g
                    End If
                    'en division
                    jeua22.signe2.Text = ":"
                End If

            End If

            ' The third row follows the same four operation rules, using the lower neighbour's
            ' number and chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    jeua22.chiffre5.Text = chiffre4h
                    jeua22.chiffre6.Text = chiffre1b
                    jeua22.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        jeua22.chiffre5.Text = chiffre4h
                        jeua22.chiffre6.Text = chiffre1b
                    Else
                        jeua22.chiffre5.Text = chiffre1b
                        jeua22.chiffre6.Text = chiffre4h
                    End If
                    jeua22.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        jeua22.chiffre5.Text = chiffre4h
                        jeua22.chiffre6.Text = chiffre1b
                    Else
                        jeua22.chiffre5.Text = chiffre1b
                        jeua22.chiffre6.Text = chiffre4h
                    End If
                    'en multiplication
                    jeua22.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        jeua22.chiffre5.Text = chiffre4h
                        jeua22.chiffre6.Text = chiffre1b
                    Else
                        jeua22.chiffre5.Text = chiffre1b
                        jeua22.chiffre6.Text = chiffre4h
                    End If
                    'en division
                    jeua22.signe3.Text = ":"
                End If

            End If

            ' A missing side neighbour gets "/" in both operand fields and in the result, and its
            ' result field is disabled so no answer can be typed there.
            If trd1 = 0 Then
                jeua22.chiffre3.Text = "/"
                jeua22.chiffre4.Text = "/"
                jeua22.resultat2.Text = "/"
                jeua22.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                jeua22.chiffre5.Text = "/"
                jeua22.chiffre6.Text = "/"
                jeua22.resultat3.Text = "/"
                jeua22.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are absent. With one or both present it
            ' stays enabled alongside the first row.
            If trd1 = 0 And trh1 = 0 Then
                jeua22.total.Text = "/"
                jeua22.total.Enabled = False
            End If

            'pour la multiplication par 10 par 100 et 1000 et 10000 et 100000
            If chiffremultiple = 1 Then
                ' The m labels show nombrechiffre followed by " x". With nombrechiffre 10, for
                ' example, m1 reads "10 x". Only rows that exist get their labels.
                jeua22.m1.Text = nombrechiffre & " x"
                jeua22.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    jeua22.m3.Text = nombrechiffre & " x"
                    jeua22.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jeua22.m5.Text = nombrechiffre & " x"
                    jeua22.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        'verification de triangle droit
        If trg1 = 0 Then

            ' The left placement runs only if the right one did not snap. It mirrors the first
            ' search with the opposite offset and the opposite anchor side.
            For a = 1 To 61  'ranger par colonne
                For b = 2 To 6 Step 2  ' le 3eme rang
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' For a piece to the anchor's left, the anchor's g side is the one
                            ' that touches, so its key ends in "g".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()


                            ' The target is 30 left of the anchor. Anchor at Left 100, Top 200 and
                            ' piece at Left 65, Top 208 give offsets −5 and 8, so the piece snaps
                            ' to Left 70, Top 200.
                            If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And _
                                triangle38_1.Left - (ctrl.Left - 30) <= 10 And triangle38_1.Left - (ctrl.Left - 30) >= -10 Then


                                ' Colour 3 or 4 on the anchor's g side is accepted. The anchor's g
                                ' number becomes chiffre2g, paired with this piece's d number in
                                ' row one.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()

                                    chiffre2g = chiffreg
                                    triangle38_1.Top = ctrl.Top
                                    triangle38_1.Left = ctrl.Left - 30

                                    triangle38_1.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this branch of the handler.
                                    gauche = 1

                                Else
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next


            If trg2 = 1 Then


                For c = 1 To 61  'ranger par colonne
                    For d = 2 To 6 Step 2  ' le rang
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls


                            If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()


                                ' A neighbour to the left sits exactly 30 before the piece on the
                                ' same Top, and its d side must have colour 1 or 4.
                                If triangle38_1.Left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then


                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()

                                        ' chiffre3d is paired with this piece's g number in the
                                        ' second row.
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else

                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next
                Next
            End If

            'verification de troisieme triangle

            If trg2 = 1 Then


                For f = 1 To 61  'ranger par colonne
                    For g = 2 To 6 Step 2  ' le rang
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls


                            If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The check below the piece is the same as in the right placement
                                ' and writes the same chiffre4h field.
                                If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.Left = ctrl3.Left Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh2 = 1


                                    Else

                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If


                        Next ctrl3

                    Next

                Next
            End If
            'lancement du calcul a droite
            For h = 1 To 61  'ranger par colonne
                ' The overlap scan repeats here because this branch runs only when the first one
                ' did not. Each placement gets its own check before its window opens.
                For i = 1 To 5 Step 2  ' le 2eme rang
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then


                            If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                triangle38_1.Enabled = True
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.Left = triangle38_2.Left
                                triangle38_1.Enabled = True
                                Exit Sub
                            End If

                        End If

                    Next

                Next

            Next


            ' The window rows mirror the first branch with sides swapped: row one pairs chiffre2g
            ' with chiffre1d, and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim jeua23 As New calculseul
                jeua23.Show()

                If operation = 1 Then

                    jeua23.chiffre1.Text = chiffre2g
                    jeua23.chiffre2.Text = chiffre1d
                    jeua23.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        jeua23.chiffre1.Text = chiffre2g
                        jeua23.chiffre2.Text = chiffre1d
                    Else
                        jeua23.chiffre1.Text = chiffre1d
                        jeua23.chiffre2.Text = chiffre2g
                    End If
                    jeua23.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        jeua23.chiffre1.Text = chiffre2g
                        jeua23.chiffre2.Text = chiffre1d
                    Else
                        jeua23.chiffre1.Text = chiffre1d
                        jeua23.chiffre2.Text = chiffre2g
                    End If
                    'en multiplication
                    jeua23.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        jeua23.chiffre1.Text = chiffre2g
                        jeua23.chiffre2.Text = chiffre1d
                    Else
                        jeua23.chiffre1.Text = chiffre1d
                        jeua23.chiffre2.Text = chiffre2g
                    End If
                    'en division
                    jeua23.signe1.Text = ":"
                End If

                ' Row two depends on trd2, which only the left-neighbour scan of this branch sets.
                If trd2 = 1 Then

                    If operation = 1 Then

                        jeua23.chiffre3.Text = chiffre3d
                        jeua23.chiffre4.Text = chiffre1g
                        jeua23.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jeua23.chiffre3.Text = chiffre3d
                            jeua23.chiffre4.Text = chiffre1g
                        Else
                            jeua23.chiffre3.Text = chiffre1g
                            jeua23.chiffre4.Text = chiffre3d
                        End If
                        jeua23.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            jeua23.chiffre3.Text = chiffre3d
                            jeua23.chiffre4.Text = chiffre1g
                        Else
                            jeua23.chiffre3.Text = chiffre1g
                            jeua23.chiffre4.Text = chiffre3d
                        End If
                        'en multiplication
                        jeua23.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            jeua23.chiffre3.Text = chiffre3d
                            jeua23.chiffre4.Text = chiffre1g
                        Else
                            jeua23.chiffre3.Text = chiffre1g
                            jeua23.chiffre4.Text = chiffre3d
                        End If
                        'en division
                        jeua23.signe2.Text = ":"
                    End If

                End If

                ' Row three uses trh2 and the same chiffre4h and chiffre1b pair as the first
                ' branch.
                If trh2 = 1 Then

                    If operation = 1 Then

                        jeua23.chiffre5.Text = chiffre4h
                        jeua23.chiffre6.Text = chiffre1b
                        jeua23.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            jeua23.chiffre5.Text = chiffre4h
                            jeua23.chiffre6.Text = chiffre1b
                        Else
                            jeua23.chiffre5.Text = chiffre1b
                            jeua23.chiffre6.Text = chiffre4h
                        End If
                        jeua23.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then

                            jeua23.chiffre5.Text = chiffre4h
                            jeua23.chiffre6.Text = chiffre1b
                        Else

                            jeua23.chiffre5.Text = chiffre1b
                            jeua23.chiffre6.Text = chiffre4h

                        End If

                        'en multiplication
                        jeua23.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            jeua23.chiffre5.Text = chiffre4h
                            jeua23.chiffre6.Text = chiffre1b
                        Else
                            jeua23.chiffre5.Text = chiffre1b
                            jeua23.chiffre6.Text = chiffre4h
                        End If
                        'en division
                        jeua23.signe3.Text = ":"
                    End If

                End If

                ' Absent rows get the same "/" placeholders and disabled results as in the first
                ' branch.
                If trd2 = 0 Then
                    jeua23.chiffre3.Text = "/"
                    jeua23.chiffre4.Text = "/"
                    jeua23.resultat2.Text = "/"
                    jeua23.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    jeua23.chiffre5.Text = "/"
                    jeua23.chiffre6.Text = "/"
                    jeua23.resultat3.Text = "/"
                    jeua23.resultat3.Enabled = False
                End If

                ' total is disabled only when neither extra row was filled.
                If trd2 = 0 And trh2 = 0 Then
                    jeua23.total.Text = "/"
                    jeua23.total.Enabled = False
                End If

                'pour la multiplication par 10 par 100 et 1000 et 10000 et 100000
                If chiffremultiple = 1 Then
                    ' The m labels are filled under the same chiffremultiple rule, keyed on this
                    ' branch's flags.
                    jeua23.m1.Text = nombrechiffre & " x"
                    jeua23.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        jeua23.m3.Text = nombrechiffre & " x"
                        jeua23.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jeua23.m5.Text = nombrechiffre & " x"
                        jeua23.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        'verification du haut

        If trg1 = 0 And trg2 = 0 Then
            ' The top placement is tried last, only when neither side placement snapped. The
            ' target is 53 above an anchor at the same Left.
            For a = 1 To 61  'ranger par colonne
                For b = 2 To 6 Step 2  ' le 3eme rang
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle And Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The anchor's h side is the one that touches a piece placed on top of
                            ' it, and it must have colour 2 or 4.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            couleur_triangle()

                            ' Anchor at Top 300, Left 100 and piece at Top 250, Left 104: 250 −
                            ' 300 + 53 = 3 and the Left offset is 4. Both are within ±10, so the
                            ' piece snaps to Top 247, Left 100.
                            If triangle38_1.Top - ctrl.Top + 53 <= 10 And triangle38_1.Top - ctrl.Top + 53 >= -10 And _
                                triangle38_1.Left - ctrl.Left <= 10 And triangle38_1.Left - ctrl.Left >= -10 Then


                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    chiffrage()

                                    ' chiffre2h from the anchor is paired with this piece's b
                                    ' number chiffre1b in row one.
                                    chiffre2h = chiffreh
                                    triangle38_1.Top = ctrl.Top - 53
                                    triangle38_1.Left = ctrl.Left

                                    triangle38_1.Enabled = False

                                    trg3 = 1


                                Else
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    ' A colour mismatch here returns the piece and stops, as in
                                    ' the other two anchor searches.
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            If trg3 = 1 Then


                For c = 1 To 61  'ranger par colonne
                    For d = 2 To 6 Step 2  ' le rang
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls


                            If ctrl2.Name = triangle2 And Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()


                                ' After the top snap, a neighbour exactly 30 to the left is
                                ' checked on its d side with colour 1 or 4, and its number goes to
                                ' chiffre3d.
                                If triangle38_1.Left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then


                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()

                                        chiffre3d = chiffred

                                        trd3 = 1


                                    Else

                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next
                Next
            End If


            If trg3 = 1 Then

                For f = 1 To 61  'ranger par colonne
                    For g = 2 To 6 Step 2  ' le rang
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 And Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()

                                ' A neighbour exactly 30 to the right is checked on its g side
                                ' with colour 3 or 4. It writes chiffre3g and sets the same trd3
                                ' flag as the left check.
                                If triangle38_1.Left + 30 = ctrl3.Left And triangle38_1.Top = ctrl3.Top Then


                                    If (couleur = 3 Or couleur = 4) Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd3 = 1


                                    Else

                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next
                Next
            End If

            ' The top placement runs the same odd-rank overlap check before opening its window.
            For h = 1 To 61  'ranger par colonne
                For i = 1 To 5 Step 2  ' le 2eme rang
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 And Not ctrl4.Enabled Then


                            If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                triangle38_1.Enabled = True
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.Left = triangle38_2.Left
                                triangle38_1.Enabled = True
                                Exit Sub
                            End If

                        End If

                    Next

                Next

            Next


            ' Row one pairs chiffre2h with chiffre1b. Row two reads chiffre3d and chiffre1g when
            ' trd3 is 1.
            If trg3 = 1 Then
                Dim jeua24 As New calculseul
                jeua24.Show()

                If operation = 1 Then

                    jeua24.chiffre1.Text = chiffre2h
                    jeua24.chiffre2.Text = chiffre1b
                    jeua24.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        jeua24.chiffre1.Text = chiffre2h
                        jeua24.chiffre2.Text = chiffre1b
                    Else
                        jeua24.chiffre1.Text = chiffre1b
                        jeua24.chiffre2.Text = chiffre2h
                    End If
                    jeua24.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then

                        jeua24.chiffre1.Text = chiffre2h
                        jeua24.chiffre2.Text = chiffre1b
                    Else

                        jeua24.chiffre1.Text = chiffre1b
                        jeua24.chiffre2.Text = chiffre2h
                    End If
                    'en multiplication
                    jeua24.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then
                        jeua24.chiffre1.Text = chiffre2h
                        jeua24.chiffre2.Text = chiffre1b
                    Else
                        jeua24.chiffre1.Text = chiffre1b
                        jeua24.chiffre2.Text = chiffre2h
                    End If
                    jeua24.signe1.Text = ":"
                End If

                ' The second row follows the four operation rules with chiffre3d and chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then

                        jeua24.chiffre3.Text = chiffre3d
                        jeua24.chiffre4.Text = chiffre1g
                        jeua24.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            jeua24.chiffre3.Text = chiffre3d
                            jeua24.chiffre4.Text = chiffre1g
                        Else
                            jeua24.chiffre3.Text = chiffre1g
                            jeua24.chiffre4.Text = chiffre3d
                        End If
                        jeua24.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            jeua24.chiffre3.Text = chiffre3d
                            jeua24.chiffre4.Text = chiffre1g
                        Else
                            jeua24.chiffre3.Text = chiffre1g
                            jeua24.chiffre4.Text = chiffre3d
                        End If
                        'en multiplication
                        jeua24.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            jeua24.chiffre3.Text = chiffre3d
                            jeua24.chiffre4.Text = chiffre1g
                        Else
                            jeua24.chiffre3.Text = chiffre1g
                            jeua24.chiffre4.Text = chiffre3d
                        End If
                        'en division
                        jeua24.signe2.Text = ":"

                    End If

                End If

                ' The third row is filled from chiffre4h and chiffre1b only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then

                        jeua24.chiffre5.Text = chiffre4h
                        jeua24.chiffre6.Text = chiffre1b
                        jeua24.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            jeua24.chiffre5.Text = chiffre4h
                            jeua24.chiffre6.Text = chiffre1b
                        Else
                            jeua24.chiffre5.Text = chiffre1b
                            jeua24.chiffre6.Text = chiffre4h
                        End If
                        jeua24.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            jeua24.chiffre5.Text = chiffre4h
                            jeua24.chiffre6.Text = chiffre1b
                        Else
                            jeua24.chiffre5.Text = chiffre1b
                            jeua24.chiffre6.Text = chiffre4h
                        End If
                        'en multiplication
                        jeua24.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            jeua24.chiffre5.Text = chiffre4h
                            jeua24.chiffre6.Text = chiffre1b
                        Else
                            jeua24.chiffre5.Text = chiffre1b
                            jeua24.chiffre6.Text = chiffre4h
                        End If
                        'en division
                        jeua24.signe3.Text = ":"
                    End If

                End If

                ' Rows whose flag is 0 receive the "/" placeholders and a disabled result field.
                If trd3 = 0 Then
                    jeua24.chiffre3.Text = "/"
                    jeua24.chiffre4.Text = "/"
                    jeua24.resultat2.Text = "/"
                    jeua24.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    jeua24.chiffre5.Text = "/"
                    jeua24.chiffre6.Text = "/"
                    jeua24.resultat3.Text = "/"
                    jeua24.resultat3.Enabled = False
                End If

                ' As in the other branches, total is disabled only when both extra rows are
                ' absent.
                If trd3 = 0 And trh3 = 0 Then
                    jeua24.total.Text = "/"
                    jeua24.total.Enabled = False
                End If

                'pour la multiplication par 10 par 100 et 1000 et 10000 et 100000
                If chiffremultiple = 1 Then
                    ' The m labels for the top placement are written under the same
                    ' chiffremultiple and flag rules.
                    jeua24.m1.Text = nombrechiffre & " x"
                    jeua24.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        jeua24.m3.Text = nombrechiffre & " x"
                        jeua24.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jeua24.m5.Text = nombrechiffre & " x"
                        jeua24.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' At most one placement flag can be 1, because each later branch runs only when the
        ' earlier ones did not snap. Each accepted release therefore adds exactly one to
        ' compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When nothing snapped, the piece returns to triangle38_2's position. A release away from
        ' every anchor therefore leaves no piece stranded on the board.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_1.Top = triangle38_2.Top
            triangle38_1.Left = triangle38_2.Left
        End If
    End Sub
End Class
