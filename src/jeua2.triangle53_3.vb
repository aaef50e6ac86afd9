' Handles the release of one draggable triangle piece on a puzzle board. It tries to snap the
' piece against a piece already placed on Panel1, checks its other sides for more contacts and, if
' the piece attaches, opens a calculseul window preloaded with the arithmetic pairs formed by the
' touching sides. Three placement modes are tried in order: to the right of a neighbour, to its
' left, then above it, and each later mode runs only if the earlier ones snapped nothing. Placed
' pieces are recognised by Enabled = False, and every rejection returns the piece to
' triangle53_2's position. Form-level fields such as trg1 to trh3, couleur, chiffre and operation
' carry state between the scans and the helpers couleur_triangle and chiffrage.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle53_3. After the right-button case, the piece's own
    ''' side values are fixed, then the three placement modes run in turn, each able to leave early
    ''' through Exit Sub.
    ''' </summary>
    Private Sub triangle53_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_3.MouseUpEvent
        ' A right-button release hides this piece and shows triangle53_4 in its place. The detection
        ' below does not run after a right release.
        If e.button = 2 Then
            triangle53_3.Visible = False
            triangle53_4.Visible = True
            ' BringToFront raises triangle53_4 in the panel's z-order so it draws over any pieces
            ' overlapping the same spot.
            triangle53_4.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button; releases with other buttons than 1 or 2
        ' still fall through to the detection below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag starts at 0 on each release because the window, counter and return-home logic
        ' below read only these flags. trgN marks the first contact that snapped the piece in mode
        ' N, trdN a horizontal second contact and trhN a contact below.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' This piece's own numbers: chiffre1g is paired with a neighbour on its left, chiffre1d
        ' with a neighbour on its right and chiffre1b with a neighbour below, as the second
        ' operand in the calculation window.
        chiffre1g = 4 : chiffre1d = 1 : chiffre1b = 1


        '----------------------------detection côté gauche ------------------------------------------------
        '------------première verif------------------
        For a = 1 To 61


            ' Only even suffixes 2, 4 and 6 are scanned as anchors, so with a from 1 to 61 up to
            ' 183 names are tried. triangle53_3 ends in 3 and can never match itself here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Names are matched by walking every control in Panel1, so only pieces parented
                ' directly to Panel1 can be found, and each candidate name costs one full pass
                ' over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = [triangle] Then
                        ' An anchor must already be placed (Enabled = False) and its Top must lie
                        ' above socle1.Top minus one piece height; the follow-up side checks
                        ' further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_2 gives "7_2" and couleur1 becomes "coul7_2d"; the length
                            ' 12 just takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, with couleur1 naming which
                            ' neighbour and side it concerns; the call happens for every placed
                            ' anchor even when the position test then fails.
                            couleur_triangle()

                            ' Snap window of ±10 px on both axes around the slot 30 px right of
                            ' the anchor at the same Top. Example: anchor at Left 100, Top 200 and
                            ' piece dropped at Left 125, Top 205 give differences -5 and 5, so the
                            ' piece is accepted and moved to Left 130, Top 200.
                            If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left + 30) <= 10 And triangle53_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 1 and 4 accept this contact; any other code sends the
                                ' piece back and ends the handler without the overlap check,
                                ' window or counter update.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage runs with chiffre set to the same side key, and
                                    ' the neighbour's number is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred


                                    ' The snap aligns exactly, which the later checks depend on:
                                    ' they compare positions with = at fixed offsets of 30 and 53
                                    ' px, with no tolerance.
                                    triangle53_3.Top = ctrl.Top
                                    triangle53_3.Left = ctrl.Left + 30
                                    ' Disabling gives the piece the same Enabled = False mark
                                    ' these scans use to recognise settled pieces.
                                    triangle53_3.Enabled = False
                                    ' trg1 = 1 unlocks the two follow-up checks and the
                                    ' calculation window, and it stops the right-side and above
                                    ' modes from running further down.
                                    trg1 = 1

                                Else
                                    ' The rejected piece goes back to triangle53_2's position and
                                    ' the handler leaves at once.
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    Exit Sub

                                End If


                            End If

                        End If

                    End If

                Next

            Next

        Next

        If trg1 = 1 Then

            ' With the piece snapped, look for a placed even-suffixed piece directly to its right,
            ' exactly 30 px further along on the same Top.
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = [triangle2] Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g key is read, and codes 1 to 4 are all
                                ' accepted, so only a code outside that range rejects the drop.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Because the snap set Left and Top exactly, a neighbour aligned
                                ' at the slot, for example Left 160 next to a piece at Left 130,
                                ' matches with plain equality.
                                If triangle53_3.Left + 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes row two's first operand, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A rejected second contact undoes the snap: the piece
                                        ' returns to triangle53_2's position and is enabled again,
                                        ' since the snap had disabled it.
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

        End If

        '************gauche vertical



        If trg1 = 1 Then

            ' Vertical check: a placed piece whose Top is exactly 53 px lower at the same Left
            ' lies below this one, and its h key is read.
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = [triangle3] Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                    ' Only codes 3 and 4 accept a contact from below; the number
                                    ' goes to chiffre4h and feeds row three of the window.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check, run whether or not a snap happened. Odd-suffixed pieces (1, 3, 5) are
        ' compared at exact Top and Left, and the name test skips triangle53_3 itself, which this
        ' odd range does include.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = [triangle4] Then

                        If ctrl4.Enabled = False Then

                            ' Exact equality only catches a piece sitting on the very same slot; a
                            ' near miss does not count as an overlap.
                            If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left _
                             And ctrl4.Name <> "triangle53_3" Then
                                ' The piece ends enabled at triangle53_2's position, and no window
                                ' or counter update follows.
                                triangle53_3.Enabled = True
                                triangle53_3.Top = triangle53_2.Top
                                triangle53_3.Left = triangle53_2.Left
                                triangle53_3.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If

                Next


            Next

        Next


        ' A new calculseul window is created and shown for each successful drop in this mode, and
        ' its labels are filled after Show.
        If trg1 = 1 Then

            Dim calculFenetre1 As New calculseul
            calculFenetre1.Show()
            ' operation selects the sign; values other than 1 to 4 leave row one's labels
            ' untouched.
            If operation = 1 Then
                ' Addition keeps a fixed order: the neighbour's number first, this piece's
                ' chiffre1g second.
                calculFenetre1.chiffre1.Text = chiffre2d
                calculFenetre1.chiffre2.Text = chiffre1g
                calculFenetre1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so chiffre2d = 2 and chiffre1g = 4
                ' show 4 - 2 and never a negative result; equal values take the Else order.
                If chiffre2d > chiffre1g Then
                    calculFenetre1.chiffre1.Text = chiffre2d
                    calculFenetre1.chiffre2.Text = chiffre1g
                Else
                    calculFenetre1.chiffre1.Text = chiffre1g
                    calculFenetre1.chiffre2.Text = chiffre2d
                End If

                calculFenetre1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2, which picks at random the operand shown first for multiplication.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculFenetre1.chiffre1.Text = chiffre2d
                    calculFenetre1.chiffre2.Text = chiffre1g
                Else
                    calculFenetre1.chiffre1.Text = chiffre1g
                    calculFenetre1.chiffre2.Text = chiffre2d
                End If


                calculFenetre1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders the operands like subtraction, larger first, so chiffre2d = 8
                ' and chiffre1g = 4 show 8 : 4.
                If chiffre2d > chiffre1g Then
                    calculFenetre1.chiffre1.Text = chiffre2d
                    calculFenetre1.chiffre2.Text = chiffre1g
                Else
                    calculFenetre1.chiffre1.Text = chiffre1g
                    calculFenetre1.chiffre2.Text = chiffre2d
                End If

                calculFenetre1.signe1.Text = ":"

            End If

            ' Row two is filled only when the right-hand contact was found; it pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculFenetre1.chiffre3.Text = chiffre3g
                    calculFenetre1.chiffre4.Text = chiffre1d
                    calculFenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculFenetre1.chiffre3.Text = chiffre3g
                        calculFenetre1.chiffre4.Text = chiffre1d
                    Else
                        calculFenetre1.chiffre3.Text = chiffre1d
                        calculFenetre1.chiffre4.Text = chiffre3g
                    End If

                    calculFenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    ' Row two makes its own draw, so its operand order is independent of row
                    ' one's.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculFenetre1.chiffre3.Text = chiffre3g
                        calculFenetre1.chiffre4.Text = chiffre1d
                    Else
                        calculFenetre1.chiffre3.Text = chiffre1d
                        calculFenetre1.chiffre4.Text = chiffre3g
                    End If


                    calculFenetre1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculFenetre1.chiffre3.Text = chiffre3g
                        calculFenetre1.chiffre4.Text = chiffre1d
                    Else
                        calculFenetre1.chiffre3.Text = chiffre1d
                        calculFenetre1.chiffre4.Text = chiffre3g
                    End If

                    calculFenetre1.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then


                If operation = 1 Then
                    calculFenetre1.chiffre5.Text = chiffre4h
                    calculFenetre1.chiffre6.Text = chiffre1b
                    calculFenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculFenetre1.chiffre5.Text = chiffre4h
                        calculFenetre1.chiffre6.Text = chiffre1b
                    Else : calculFenetre1.chiffre5.Text = chiffre1b
                        calculFenetre1.chiffre6.Text = chiffre4h
                    End If

                    calculFenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculFenetre1.chiffre5.Text = chiffre4h
                        calculFenetre1.chiffre6.Text = chiffre1b
                    Else
                        calculFenetre1.chiffre5.Text = chiffre1b
                        calculFenetre1.chiffre6.Text = chiffre4h
                    End If


                    calculFenetre1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculFenetre1.chiffre5.Text = chiffre4h
                        calculFenetre1.chiffre6.Text = chiffre1b
                    Else
                        calculFenetre1.chiffre5.Text = chiffre1b
                        calculFenetre1.chiffre6.Text = chiffre4h
                    End If

                    calculFenetre1.signe3.Text = ":"

                End If


            End If
            'affichage les chiffre a ecrire
            If trd1 = 0 Then
                ' Rows with no contact show "/" in both operand labels and in a disabled answer
                ' box.
                calculFenetre1.chiffre3.Text = "/"
                calculFenetre1.chiffre4.Text = "/"
                calculFenetre1.resultat2.Text = "/"
                calculFenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculFenetre1.chiffre5.Text = "/"
                calculFenetre1.chiffre6.Text = "/"
                calculFenetre1.resultat3.Text = "/"
                calculFenetre1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing; with just one of
            ' them present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculFenetre1.total.Text = "/"
                calculFenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a present row gets nombrechiffre
            ' followed by " x", so nombrechiffre = 10 gives "10 x". m1 and m2 are filled whenever
            ' this flag is set, since row one exists whenever the window opens.
            If chiffremultiple = 1 Then
                calculFenetre1.m1.Text = nombrechiffre & " x"
                calculFenetre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculFenetre1.m3.Text = nombrechiffre & " x"
                    calculFenetre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculFenetre1.m5.Text = nombrechiffre & " x"
                    calculFenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If


        ''----------------------------------------detection côté droit---------------------------------------
        If trg1 = 0 Then
            'gauche droit
            For a = 1 To 61


                ' Runs only when no left-side snap happened: the same even-suffixed anchors are
                ' searched, now for a slot 30 px to the anchor's left.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = [triangle] Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' With the piece left of the anchor, the anchor's g key is read
                                ' instead of d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 200, Top 150 and piece at Left 176, Top
                                ' 144 give 176 - 170 = 6 and 144 - 150 = -6, both within ±10, so
                                ' the piece snaps to Left 170, Top 150.
                                If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left - 30) <= 10 And triangle53_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Any code from 1 to 4 accepts this first contact.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle53_3.Top = ctrl.Top
                                        triangle53_3.Left = ctrl.Left - 30
                                        triangle53_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; nothing else in
                                        ' this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The follow-up checks run only after the snap has fixed the piece's exact position.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = [triangle2] Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Second contact on the opposite side: a placed piece exactly
                                    ' 30 px to the left, whose d key must give code 1 or 4; its
                                    ' number goes into chiffre3d.
                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next

            End If

            '************gauche vertical



            If trg2 = 1 Then

                ' The vertical check works exactly as in the left-side mode and writes the same
                ' chiffre4h.
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = [triangle3] Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap check as in the left-side mode, with the same exclusion of
            ' triangle53_3.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = [triangle4] Then

                            If ctrl4.Enabled = False Then

                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left _
                                 And ctrl4.Name <> "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next


                Next

            Next

            If trg2 = 1 Then

                Dim calculFenetre2 As New calculseul
                calculFenetre2.Show()

                If operation = 1 Then
                    ' Row one pairs the anchor's chiffre2g with chiffre1d, this piece's value for
                    ' a neighbour on its right.
                    calculFenetre2.chiffre1.Text = chiffre2g
                    calculFenetre2.chiffre2.Text = chiffre1d
                    calculFenetre2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 3 and chiffre1d = 1 show 3 - 1; had chiffre2g also been
                    ' 1, the Else order would show chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calculFenetre2.chiffre1.Text = chiffre2g
                        calculFenetre2.chiffre2.Text = chiffre1d
                    Else
                        calculFenetre2.chiffre1.Text = chiffre1d
                        calculFenetre2.chiffre2.Text = chiffre2g
                    End If

                    calculFenetre2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculFenetre2.chiffre1.Text = chiffre2g
                        calculFenetre2.chiffre2.Text = chiffre1d
                    Else
                        calculFenetre2.chiffre1.Text = chiffre1d
                        calculFenetre2.chiffre2.Text = chiffre2g
                    End If


                    calculFenetre2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculFenetre2.chiffre1.Text = chiffre2g
                        calculFenetre2.chiffre2.Text = chiffre1d
                    Else
                        calculFenetre2.chiffre1.Text = chiffre1d
                        calculFenetre2.chiffre2.Text = chiffre2g
                    End If

                    calculFenetre2.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculFenetre2.chiffre3.Text = chiffre3d
                        calculFenetre2.chiffre4.Text = chiffre1g
                        calculFenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculFenetre2.chiffre3.Text = chiffre3d
                            calculFenetre2.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre2.chiffre3.Text = chiffre1g
                            calculFenetre2.chiffre4.Text = chiffre3d
                        End If

                        calculFenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculFenetre2.chiffre3.Text = chiffre3d
                            calculFenetre2.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre2.chiffre3.Text = chiffre1g
                            calculFenetre2.chiffre4.Text = chiffre3d
                        End If


                        calculFenetre2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculFenetre2.chiffre3.Text = chiffre3d
                            calculFenetre2.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre2.chiffre3.Text = chiffre1g
                            calculFenetre2.chiffre4.Text = chiffre3d
                        End If

                        calculFenetre2.signe2.Text = ":"

                    End If

                End If

                ' Row three again pairs chiffre4h with chiffre1b.
                If trh2 = 1 Then


                    If operation = 1 Then
                        calculFenetre2.chiffre5.Text = chiffre4h
                        calculFenetre2.chiffre6.Text = chiffre1b
                        calculFenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculFenetre2.chiffre5.Text = chiffre4h
                            calculFenetre2.chiffre6.Text = chiffre1b
                        Else : calculFenetre2.chiffre5.Text = chiffre1b
                            calculFenetre2.chiffre6.Text = chiffre4h
                        End If

                        calculFenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculFenetre2.chiffre5.Text = chiffre4h
                            calculFenetre2.chiffre6.Text = chiffre1b
                        Else
                            calculFenetre2.chiffre5.Text = chiffre1b
                            calculFenetre2.chiffre6.Text = chiffre4h
                        End If


                        calculFenetre2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculFenetre2.chiffre5.Text = chiffre4h
                            calculFenetre2.chiffre6.Text = chiffre1b
                        Else
                            calculFenetre2.chiffre5.Text = chiffre1b
                            calculFenetre2.chiffre6.Text = chiffre4h
                        End If

                        calculFenetre2.signe3.Text = ":"

                    End If


                End If
                'affichage les chiffre a ecrire
                If trd2 = 0 Then
                    calculFenetre2.chiffre3.Text = "/"
                    calculFenetre2.chiffre4.Text = "/"
                    calculFenetre2.resultat2.Text = "/"
                    calculFenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculFenetre2.chiffre5.Text = "/"
                    calculFenetre2.chiffre6.Text = "/"
                    calculFenetre2.resultat3.Text = "/"
                    calculFenetre2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculFenetre2.total.Text = "/"
                    calculFenetre2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculFenetre2.m1.Text = nombrechiffre & " x"
                    calculFenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculFenetre2.m3.Text = nombrechiffre & " x"
                        calculFenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculFenetre2.m5.Text = nombrechiffre & " x"
                        calculFenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ''''''''''''''''gauche horizontal terminer***************************************************************************************

        If trg1 = 0 And trg2 = 0 Then
            ' Last mode, tried only when neither horizontal mode snapped: the piece is placed
            ' above an anchor, at the same Left and 53 px higher.
            For a = 1 To 61


                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = [triangle] Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 makes the target slot ctrl.Top - 53. Example: anchor
                                ' at Top 300, Left 100 and piece at Top 250, Left 104 give 250 -
                                ' 300 + 53 = 3 and 4, both within ±10, so the piece snaps to Top
                                ' 247, Left 100.
                                If triangle53_3.Top - ctrl.Top + 53 <= 10 And triangle53_3.Top - ctrl.Top + 53 >= -10 And triangle53_3.Left - ctrl.Left <= 10 And triangle53_3.Left - ctrl.Left >= -10 Then

                                    ' Only codes 3 and 4 on the anchor's h key accept this
                                    ' contact, the same rule as the vertical check in the other
                                    ' modes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre2h becomes row one's first operand, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle53_3.Top = ctrl.Top - 53
                                        triangle53_3.Left = ctrl.Left

                                        triangle53_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Left neighbour of the raised piece: exactly 30 px to the left on the new Top,
            ' accepted for codes 1 or 4 on its d key.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = [triangle2] Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next

            End If



            ' Right neighbour of the raised piece: exactly 30 px to the right, accepted for codes
            ' 1 to 4 on its g key; it sets the same trd3 flag as the left check.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = [triangle3] Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle53_3.Left + 30 = ctrl3.Left And triangle53_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap check as in the two horizontal modes.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = [triangle4] Then

                            If ctrl4.Enabled = False Then

                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left _
                                 And ctrl4.Name <> "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next


                Next

            Next


            If trg3 = 1 Then

                Dim calculFenetre3 As New calculseul
                calculFenetre3.Show()
                If operation = 1 Then
                    ' Row one pairs the lower anchor's chiffre2h with chiffre1b.
                    calculFenetre3.chiffre1.Text = chiffre2h
                    calculFenetre3.chiffre2.Text = chiffre1b
                    calculFenetre3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 5 and chiffre1b = 1 show 5 - 1; the larger value always
                    ' comes first.
                    If chiffre2h > chiffre1b Then
                        calculFenetre3.chiffre1.Text = chiffre2h
                        calculFenetre3.chiffre2.Text = chiffre1b
                    Else
                        calculFenetre3.chiffre1.Text = chiffre1b
                        calculFenetre3.chiffre2.Text = chiffre2h
                    End If

                    calculFenetre3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculFenetre3.chiffre1.Text = chiffre2h
                        calculFenetre3.chiffre2.Text = chiffre1b
                    Else
                        calculFenetre3.chiffre1.Text = chiffre1b
                        calculFenetre3.chiffre2.Text = chiffre2h
                    End If


                    calculFenetre3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculFenetre3.chiffre1.Text = chiffre2h
                        calculFenetre3.chiffre2.Text = chiffre1b
                    Else
                        calculFenetre3.chiffre1.Text = chiffre1b
                        calculFenetre3.chiffre2.Text = chiffre2h
                    End If

                    calculFenetre3.signe1.Text = ":"

                End If

                ' Row two reads chiffre3d and pairs it with chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculFenetre3.chiffre3.Text = chiffre3d
                        calculFenetre3.chiffre4.Text = chiffre1g
                        calculFenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculFenetre3.chiffre3.Text = chiffre3d
                            calculFenetre3.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre3.chiffre3.Text = chiffre1g
                            calculFenetre3.chiffre4.Text = chiffre3d
                        End If

                        calculFenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculFenetre3.chiffre3.Text = chiffre3d
                            calculFenetre3.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre3.chiffre3.Text = chiffre1g
                            calculFenetre3.chiffre4.Text = chiffre3d
                        End If


                        calculFenetre3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculFenetre3.chiffre3.Text = chiffre3d
                            calculFenetre3.chiffre4.Text = chiffre1g
                        Else
                            calculFenetre3.chiffre3.Text = chiffre1g
                            calculFenetre3.chiffre4.Text = chiffre3d
                        End If

                        calculFenetre3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then


                    If operation = 1 Then
                        calculFenetre3.chiffre5.Text = chiffre4h
                        calculFenetre3.chiffre6.Text = chiffre1b
                        calculFenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculFenetre3.chiffre5.Text = chiffre4h
                            calculFenetre3.chiffre6.Text = chiffre1b
                        Else : calculFenetre3.chiffre5.Text = chiffre1b
                            calculFenetre3.chiffre6.Text = chiffre4h
                        End If

                        calculFenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculFenetre3.chiffre5.Text = chiffre4h
                            calculFenetre3.chiffre6.Text = chiffre1b
                        Else
                            calculFenetre3.chiffre5.Text = chiffre1b
                            calculFenetre3.chiffre6.Text = chiffre4h
                        End If


                        calculFenetre3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculFenetre3.chiffre5.Text = chiffre4h
                            calculFenetre3.chiffre6.Text = chiffre1b
                        Else
                            calculFenetre3.chiffre5.Text = chiffre1b
                            calculFenetre3.chiffre6.Text = chiffre4h
                        End If

                        calculFenetre3.signe3.Text = ":"

                    End If


                End If
                'affichage les chiffre a ecrire
                If trd3 = 0 Then
                    calculFenetre3.chiffre3.Text = "/"
                    calculFenetre3.chiffre4.Text = "/"
                    calculFenetre3.resultat2.Text = "/"
                    calculFenetre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculFenetre3.chiffre5.Text = "/"
                    calculFenetre3.chiffre6.Text = "/"
                    calculFenetre3.resultat3.Text = "/"
                    calculFenetre3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculFenetre3.total.Text = "/"
                    calculFenetre3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculFenetre3.m1.Text = nombrechiffre & " x"
                    calculFenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculFenetre3.m3.Text = nombrechiffre & " x"
                        calculFenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculFenetre3.m5.Text = nombrechiffre & " x"
                        calculFenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If


        End If


        ' The counter grows once per release that produced any snap, whichever mode made it, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop with no anchor in range in any mode also ends with the piece back at
        ' triangle53_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_3.Top = triangle53_2.Top
            triangle53_3.Left = triangle53_2.Left
        End If


    End Sub

End Class
