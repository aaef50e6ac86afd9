' Handles releasing the mouse over the piece triangle54_4. A right click swaps it for
' triangle54_5; otherwise the handler tries to snap the piece beside or below a piece already
' placed (disabled) in Panel1. Three placements are tried in order: to the right of a placed
' piece, to its left, then beneath it, and each later one runs only if the earlier ones did not
' snap. After a snap, the exact neighbouring slots are checked for more placed pieces, whose
' colours and numbers come back through the shared couleur, chiffred, chiffreg and chiffreb
' variables. A colour that does not fit, or an even-numbered piece on the same spot, sends the
' piece back to triangle54_1's position; a good placement opens a calculseul form with up to three
' number pairs and advances compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button codes follow the convention used below, 1 for left and 2 for right. A release with
    ''' any other code leaves _mouseDown untouched but still runs every placement check.
    ''' </summary>
    Private Sub triangle54_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_4.MouseUpEvent
        ' The right button swaps this piece for triangle54_5 and brings it to the front. The snap
        ' logic below does not run for triangle54_4.
        If e.button = 2 Then

            triangle54_4.Visible = False
            triangle54_5.Visible = True
            triangle54_5.BringToFront()
            ' Leaving here skips the placement checks and the counter for this release.
            Exit Sub

        End If
        ' Only a left release clears _mouseDown; the placement checks that follow run for every
        ' code except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 record which of the
        ' three placements snapped, and the matching trd and trh flags record whether that
        ' placement's second and third neighbours were found, which decides the calculseul rows
        ' that get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own sides. chiffre1g (3) is always paired with a
        ' neighbour's d number, chiffre1d (2) with a neighbour's g number, and chiffre1h (9) with
        ' a neighbour's b number when the form is filled.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 9


        ' First placement: this piece to the right of a placed piece. The names triangle1_1 to
        ' triangle61_5 with an odd second index, 183 in all, are built one by one and matched by
        ' name, so each name scans the whole Panel1.Controls collection. Only disabled controls
        ' count as placed.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is considered only while this piece's top is more than one
                        ' triangle1_1 height above Socle1's top. A lower drop matches nothing here
                        ' and, if no other placement snaps, ends in the reset near the end.
                        If ctrl.Enabled = False And triangle54_4.Top < Socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 covers any suffix, so triangle7_3 gives coul7_3d. Each
                            ' colour lookup sets couleur1, calls couleur_triangle and then tests
                            ' couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A hit means lying within 10 pixels on both axes of the slot 30
                            ' pixels right of the placed piece. For example, a placed piece at
                            ' Left 100, Top 200 and a drop at Left 135, Top 195 give 135 - 130 = 5
                            ' and 195 - 200 = -5, so the piece snaps to Left 130, Top 200.
                            If triangle54_4.Top - ctrl.Top <= 10 And triangle54_4.Top - ctrl.Top >= -10 And triangle54_4.Left - (ctrl.Left + 30) <= 10 And triangle54_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colours 3 and 4 on the placed piece's d side accept this
                                ' piece. The number lookup works like the colour one: chiffre is
                                ' set, chiffrage is called, and chiffred is read into chiffre2d
                                ' for the first row.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact slot because the neighbour
                                    ' searches below compare positions with = and no tolerance.
                                    triangle54_4.Top = ctrl.Top
                                    triangle54_4.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, the same test these
                                    ' searches apply to other pieces.
                                    triangle54_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle54_1's position is the return spot for a rejected
                                    ' piece throughout this handler; exiting here also skips the
                                    ' counter.
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left

                                    Exit Sub
                                End If


                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour, checked only after a snap: a placed piece exactly 30 pixels to the
        ' right at the same Top. Its g colour must be 1 to 4, and its g number goes to chiffre3g
        ' for the second row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the piece was just moved onto
                                ' whole slot coordinates; a piece one pixel off is not a
                                ' neighbour.
                                If triangle54_4.Left + 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        ' The piece was disabled when it snapped, so it is enabled
                                        ' again before going back; the searches then no longer
                                        ' treat it as placed.
                                        triangle54_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Neighbour above: a placed piece at the same Left whose Top is exactly 53 less. For
        ' example, this piece at Top 200 matches one at Top 147. Its b colour must be 1 or 4, and
        ' its b number goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle54_4.Top - 53 = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        triangle54_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Collision check: an even-numbered piece (index 2, 4 or 6) placed on exactly the same
        ' Left and Top sends this piece back. It runs whether or not a snap happened and before
        ' any form is shown, so a refused spot opens no form and does not advance the counter,
        ' even if neighbour flags were already set.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then

                                triangle54_4.Enabled = True
                                triangle54_4.Top = triangle54_1.Top
                                triangle54_4.Left = triangle54_1.Left
                                triangle54_4.Enabled = (True)
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' A new calculseul form is created and shown for each successful first placement before
        ' its labels are filled. Its first row always pairs the placed piece's d number with
        ' chiffre1g.
        If trg1 = 1 Then


            Dim calculseul1 As New calculseul

            calculseul1.Show()

            ' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides, and
            ' each pair keeps its two numbers, only their order changes.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction shows the larger number first. For example, chiffre2d 2 and
                ' chiffre1g 3 give 3 - 2, and equal numbers take the Else order.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, each about half the time. It picks which number of
                ' a product is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division shows the larger number as the dividend, so 2 and 6 give 6 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If

            ' The second row is filled only when the right-hand neighbour was found, using
            ' chiffre3g against chiffre1d with the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g

                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With subtraction, chiffre3g 5 against chiffre1d 2 shows 5 - 2, while
                    ' chiffre3g 1 shows 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"

                End If
            End If

            ' The third row is filled only when the neighbour above was found, pairing chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4b

                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" in both number boxes and in its result box, and
            ' that result box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calculseul1.chiffre5.Text = "/"

                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If


            ' With neither the second nor the third row in use, the total box is disabled too,
            ' leaving only the first row to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' its m labels; for example, 3 gives "3 x". m1 and m2 are always set because the first
            ' row is always filled.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only if the first did not snap: this piece to the left of a
        ' placed piece. The first placement's collision check has already run at the drop
        ' position.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_4.Top < Socle1.Top - triangle1_1.Height Then
                                ' The colour key here uses the placed piece's g side, and any of
                                ' colours 1 to 4 accepts this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the placed piece. For
                                ' example, a placed piece at Left 100, Top 200 and a drop at Left
                                ' 62, Top 206 give 62 - 70 = -8 and 206 - 200 = 6, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle54_4.Top - ctrl.Top <= 10 And triangle54_4.Top - ctrl.Top >= -10 And triangle54_4.Left - (ctrl.Left - 30) <= 10 And triangle54_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_4.Top = ctrl.Top
                                        triangle54_4.Left = ctrl.Left - 30

                                        triangle54_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this second placement, and
                                        ' nothing in this handler sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed piece exactly 30 pixels further left at the same Top.
            ' Its d colour must be 3 or 4, and its d number fills chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_4.Left - 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Neighbour above, with the same 53-pixel rule and b colours 1 or 4 as after the first
            ' placement. A match fills chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle54_4.Top - 53 = ctrl3.Top And triangle54_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The same collision check as after the first placement, now at the position this
            ' placement snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then

                                    triangle54_4.Enabled = True
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left
                                    triangle54_4.Enabled = (True)
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The form for the second placement pairs chiffre2g with chiffre1d in the first row,
            ' chiffre3d with chiffre1g in the second, and chiffre4b with chiffre1h in the third.
            If trg2 = 1 Then


                Dim calculseul1 As New calculseul

                calculseul1.Show()

                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction here compares the placed piece's g number with chiffre1d (2), so
                    ' any larger g number comes first.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"

                End If

                ' The second row appears only when the left-hand neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre3.Text = chiffre3d

                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"

                    End If
                End If

                ' The third row appears only when the neighbour above was found.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre5.Text = chiffre4b

                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are blanked with "/" and their result boxes disabled, as in the
                ' first placement's form.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If


                ' The total box stays usable whenever at least one extra row is filled.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the first placement's form, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Third placement, tried only if neither side placement snapped: this piece beneath a
        ' placed piece, at the same Left and 53 pixels lower.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_4.Top < Socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a placed piece at Left 100, Top 147 and a drop at
                                ' Left 96, Top 205 give 205 - 147 - 53 = 5 and 96 - 100 = -4, so
                                ' the piece snaps to Left 100, Top 200. The b colour must be 1 or
                                ' 4, and the b number goes to chiffre2b.
                                If triangle54_4.Top - ctrl.Top - 53 <= 10 And triangle54_4.Top - ctrl.Top - 53 >= -10 And triangle54_4.Left - (ctrl.Left) <= 10 And triangle54_4.Left - (ctrl.Left) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle54_4.Top = ctrl.Top + 53
                                        triangle54_4.Left = ctrl.Left


                                        triangle54_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_4.Top = triangle54_1.Top
                                        triangle54_4.Left = triangle54_1.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the snapped piece: exactly 30 pixels to the left, with d
            ' colour 3 or 4, stored in chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_4.Left - 30 = ctrl2.Left And triangle54_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Here the third row comes from the right-hand neighbour, exactly 30 pixels to the
            ' right with g colour 1 to 4 and stored in chiffre4g, instead of from a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle54_4.Left + 30 = ctrl3.Left And triangle54_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle54_4.Top = triangle54_1.Top
                                            triangle54_4.Left = triangle54_1.Left
                                            triangle54_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Collision check at the position this third placement left.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_4.Top = ctrl4.Top And triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then

                                    triangle54_4.Enabled = True
                                    triangle54_4.Top = triangle54_1.Top
                                    triangle54_4.Left = triangle54_1.Left
                                    triangle54_4.Enabled = (True)
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The form for the third placement pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then


                Dim calculseul1 As New calculseul

                calculseul1.Show()

                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With subtraction, chiffre2b 4 against chiffre1h 9 shows 9 - 4.
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"

                End If

                ' The second row appears only when the left-hand neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre3.Text = chiffre3d

                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"

                    End If
                End If



                ' The third row appears only when the right-hand neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre5.Text = chiffre4g

                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"

                    End If
                End If


                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other two forms.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' The m labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' No placement snapped, so the piece returns to triangle54_1's position. Drops too low for
        ' the Socle1 test always end here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_4.Top = triangle54_1.Top
            triangle54_4.Left = triangle54_1.Left
        End If


        ' The counter shown in compteur advances once for each release that snapped the piece;
        ' every early exit above skips it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
