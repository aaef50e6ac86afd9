' Snaps the dragged piece triangle21_4 onto a disabled odd-suffix piece in Panel1 when its
' right-button-free mouse release lands near one, then opens a calculseul form with the sums
' formed by the touching edge numbers. Three placements are tried in turn: to the right of a
' piece, to the left of a piece, and 53 pixels below a piece. Each later one runs only if every
' earlier one failed. After a snap, exact-position scans look for more placed neighbours to add
' extra rows, and an overlap scan can still send the piece home. Everything is passed through
' form-level fields such as trg1..trh3, couleur1/couleur, chiffre and the chiffre* values, which
' are reset or overwritten on every release.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle21_4. It either swaps the control for triangle21_5,
    ''' or tries the three placements and, on success, fills and shows a calculseul form and bumps
    ''' the piece counter. Every rejected placement puts the piece back at triangle21_1's
    ''' coordinates and leaves with Exit Sub, which skips the counter update at the end.
    ''' </summary>
    Private Sub triangle21_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_4.MouseUpEvent
        ' Right button: hide this control and raise triangle21_5 in its place. This returns before
        ' the flags are reset, so nothing else in the handler runs for a right-click.
        If e.button = 2 Then
            triangle21_4.Visible = False
            triangle21_5.Visible = True
            triangle21_5.BringToFront()
            Exit Sub

        End If

        ' Only a left-button release clears _mouseDown. The placement check below runs for any
        ' button but the right one.
        If e.button = 1 Then _mouseDown = False
        ' The trg/trd/trh flags are form-level fields. They are cleared on every release so that a
        ' snap recorded on an earlier drop can't open a form or bump the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge values of this piece: 7 on the g side, 5 on the d side, 2 on the h side. Each
        ' row of the calculseul form pairs one of them with the value read from the neighbour's
        ' facing edge.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1h = 2

        ' Scans names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5), 183 names in
        ' all. Each name is matched against every control in Panel1, so only names that exist as
        ' controls take part.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For a=12 and b=3 this builds "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors. The dragged piece must also sit
                        ' above socle1 by at least triangle1_1's height. For example, with
                        ' socle1.Top at 500 and a height of 53, any Top of 447 or more is ignored.
                        If ctrl.Enabled = False And triangle21_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". couleur1 is filled before
                            ' couleur_triangle is called, and couleur is read right after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance of ±10 pixels on both axes around the spot 30 pixels to
                            ' the right of the anchor. An anchor at Left 200, Top 100 accepts any
                            ' drop with Left from 220 to 240 and Top from 90 to 110.
                            If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left + 30) <= 10 And triangle21_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts a right-hand snap. Any other value
                                ' within tolerance rejects the drop and sends the piece home at
                                ' once.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the edge name placed in chiffre, and
                                    ' chiffred is copied right after it. This is the anchor's
                                    ' d-side number that faces this piece's g side.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact spot. The neighbour and overlap scans
                                    ' below compare with = rather than a tolerance, so they depend
                                    ' on these exact coordinates.
                                    triangle21_4.Top = ctrl.Top
                                    triangle21_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Other pieces' handlers
                                    ' treat disabled controls as anchors, and the overlap scan
                                    ' below skips this control by name.
                                    triangle21_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Home position is wherever triangle21_1 currently is.
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now fixed, look for a second placed piece touching its other side at
        ' exactly Left+30, on the same row.
        If trg1 = 1 Then


            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    ' Same odd-suffix name scan as above, here for the neighbour on the far side.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is read, since it faces this piece's
                                ' d side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact match only: the neighbour must sit 30 pixels to the right
                                ' of this piece's snapped Left at the same Top.
                                If triangle21_4.Left + 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts the neighbour. Any other value undoes
                                    ' the snap: the piece goes home and is re-enabled so it can be
                                    ' dragged again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is paired later with chiffre1d (5) on the
                                        ' second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third edge: a placed piece exactly 53 pixels higher at the same Left. Its b edge is
        ' paired with this piece's h value.
        If trg1 = 1 Then


            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' 53 is the vertical step used for stacking. A piece at Top 153
                                ' looks for a neighbour at exactly Top 100.
                                If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                    ' couleur 1 or 4 accepts the neighbour above. Anything else
                                    ' undoes the snap and re-enables the piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row of the form, against
                                        ' chiffre1h (2).
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: scans even-suffix names (2, 4, 6), the same family as this piece. A
        ' disabled one at exactly the same Top and Left blocks the spot. This runs whether or not
        ' a snap happened, so an exact overlap at the raw drop point also sends the piece home. It
        ' then exits before the left and below placements are tried.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself, since
                            ' after a snap it is disabled and at its own position.
                            If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                triangle21_4.Enabled = True
                                triangle21_4.Top = triangle21_1.Top
                                triangle21_4.Left = triangle21_1.Left
                                triangle21_4.Enabled = True
                                ' Leaving here also skips the counter increment, even though trg1
                                ' may already be 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Reached only when the right-hand snap survived every check. One calculseul form is built
        ' per successful placement.
        If trg1 = 1 Then

            ' A new form instance is created on each successful drop; nothing here closes earlier
            ' ones.
            Dim calculeseul As New calculseul()
            calculeseul.Show()
            ' These two are set only when a form opens, and the code that reads them is not in
            ' this handler.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign for every row: 1 addition, 2 subtraction, 3 multiplication,
            ' 4 division. The first row pairs the anchor's d number with this piece's g number
            ' (7).
            If operation = 1 Then
                calculeseul.chiffre1.Text = CStr(chiffre2d)
                calculeseul.chiffre2.Text = CStr(chiffre1g)
                calculeseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger number first. With chiffre2d = 3 the row
                ' shows 7 - 3, not 3 - 7. On a tie the Else branch puts chiffre1g first, and the
                ' two numbers are equal anyway.
                If chiffre2d > chiffre1g Then
                    calculeseul.chiffre1.Text = CStr(chiffre2d)
                    calculeseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculeseul.chiffre1.Text = CStr(chiffre1g)
                    calculeseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculeseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd is in [0,1), so Int(2*Rnd()+1) is 1
                ' or 2. For example Rnd 0.7 gives Int(2.4) = 2, which shows chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculeseul.chiffre1.Text = CStr(chiffre2d)
                    calculeseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculeseul.chiffre1.Text = CStr(chiffre1g)
                    calculeseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculeseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculeseul.chiffre1.Text = CStr(chiffre2d)
                    calculeseul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculeseul.chiffre1.Text = CStr(chiffre1g)
                    calculeseul.chiffre2.Text = CStr(chiffre2d)
                End If
                calculeseul.signe1.Text = ":"
            End If

            ' Second row only if a far-side neighbour was found. It pairs chiffre3g with this
            ' piece's d number (5) using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculeseul.chiffre3.Text = CStr(chiffre3g)
                    calculeseul.chiffre4.Text = CStr(chiffre1d)
                    calculeseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Same larger-first rule: with chiffre3g = 8 the row reads 8 - 5, and with
                    ' chiffre3g = 2 it reads 5 - 2.
                    If chiffre3g > chiffre1d Then
                        calculeseul.chiffre3.Text = CStr(chiffre3g)
                        calculeseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = CStr(chiffre1d)
                        calculeseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculeseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculeseul.chiffre3.Text = CStr(chiffre3g)
                        calculeseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = CStr(chiffre1d)
                        calculeseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculeseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculeseul.chiffre3.Text = CStr(chiffre3g)
                        calculeseul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = CStr(chiffre1d)
                        calculeseul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculeseul.signe2.Text = ":"

                End If

            End If

            ' Third row only if the piece above was found, pairing chiffre4b with this piece's h
            ' number (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculeseul.chiffre5.Text = CStr(chiffre4b)
                    calculeseul.chiffre6.Text = CStr(chiffre1h)
                    calculeseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculeseul.chiffre5.Text = CStr(chiffre4b)
                        calculeseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = CStr(chiffre1h)
                        calculeseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculeseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculeseul.chiffre5.Text = CStr(chiffre4b)
                        calculeseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = CStr(chiffre1h)
                        calculeseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculeseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculeseul.chiffre5.Text = CStr(chiffre4b)
                        calculeseul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = CStr(chiffre1h)
                        calculeseul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calculeseul.signe3.Text = ":"

                End If

            End If

            ' Rows with no neighbour show "/" in both operands and in the result, and their result
            ' field is disabled so it can't be filled in.
            If trd1 = 0 Then
                calculeseul.chiffre3.Text = "/"
                calculeseul.chiffre4.Text = "/"
                calculeseul.resultat2.Text = "/"
                calculeseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculeseul.chiffre5.Text = "/"
                calculeseul.chiffre6.Text = "/"
                calculeseul.resultat3.Text = "/"
                calculeseul.resultat3.Enabled = False
            End If
            ' The total is blanked only when the form has just the first row. With any extra row
            ' it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculeseul.total.Text = "/"
                calculeseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two m labels get the prefix
            ' nombrechiffre followed by " x". Rows blanked above get no prefix.
            If chiffremultiple = 1 Then
                calculeseul.m1.Text = CStr(nombrechiffre) + " x"
                calculeseul.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calculeseul.m3.Text = CStr(nombrechiffre) + " x"
                    calculeseul.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calculeseul.m5.Text = CStr(nombrechiffre) + " x"
                    calculeseul.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If

        End If


        ' Left-hand placement, tried only when the right-hand snap found nothing: the piece snaps
        ' 30 pixels to the left of an anchor.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height rule against socle1 as the first attempt.
                            If ctrl.Enabled = False And triangle21_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's g edge is read here, since it faces this piece's d
                                ' side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Tolerance is ±10 pixels around Left = anchor.Left - 30. An
                                ' anchor at Left 200 accepts drops with Left from 160 to 180.
                                If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left - 30) <= 10 And triangle21_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 2 or 4 accepts the snap; any other value within
                                    ' tolerance sends the piece home.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_4.Top = ctrl.Top
                                        triangle21_4.Left = ctrl.Left - 30
                                        triangle21_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-hand snap and is not
                                        ' read in this handler.
                                        gauche = 1
                                    Else
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-hand snap, the far-side neighbour is expected exactly 30 pixels further
            ' left, and its d edge is read.
            If trg2 = 1 Then


                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact match only: a neighbour at Left-30 on the same Top. A
                                    ' match with the wrong couleur undoes the snap.
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        ' couleur 3 or 4 accepts the neighbour; its number goes to
                                        ' chiffre3d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece above is checked exactly as in the first attempt: exactly 53 pixels higher
            ' at the same Left, b edge, couleur 1 or 4.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' Rejection here puts the piece home re-enabled and exits
                                    ' before any form is created.
                                    If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap guard as after the first attempt, run again because the piece may have
            ' moved to a new spot in this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                    triangle21_4.Enabled = True
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    triangle21_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-hand snap. Row one pairs the anchor's g number with this piece's d
            ' number (5), the mirror of the first attempt.
            If trg2 = 1 Then

                Dim calculeseul2 As New calculseul()
                calculeseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculeseul2.chiffre1.Text = CStr(chiffre2g)
                    calculeseul2.chiffre2.Text = CStr(chiffre1d)
                    calculeseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 9 and chiffre1d = 5, subtraction shows 9 - 5. With
                    ' chiffre2g = 4 it shows 5 - 4.
                    If chiffre2g > chiffre1d Then
                        calculeseul2.chiffre1.Text = CStr(chiffre2g)
                        calculeseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculeseul2.chiffre1.Text = CStr(chiffre1d)
                        calculeseul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculeseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculeseul2.chiffre1.Text = CStr(chiffre2g)
                        calculeseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculeseul2.chiffre1.Text = CStr(chiffre1d)
                        calculeseul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculeseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculeseul2.chiffre1.Text = CStr(chiffre2g)
                        calculeseul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculeseul2.chiffre1.Text = CStr(chiffre1d)
                        calculeseul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculeseul2.signe1.Text = ":"

                End If

                ' Second row: the far-left neighbour's d number against this piece's g number (7).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculeseul2.chiffre3.Text = CStr(chiffre3d)
                        calculeseul2.chiffre4.Text = CStr(chiffre1g)
                        calculeseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul2.chiffre3.Text = CStr(chiffre3d)
                            calculeseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul2.chiffre3.Text = CStr(chiffre1g)
                            calculeseul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculeseul2.chiffre3.Text = CStr(chiffre3d)
                            calculeseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul2.chiffre3.Text = CStr(chiffre1g)
                            calculeseul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul2.chiffre3.Text = CStr(chiffre3d)
                            calculeseul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul2.chiffre3.Text = CStr(chiffre1g)
                            calculeseul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul2.signe2.Text = ":"

                    End If

                End If

                ' Third row: the piece above, chiffre4b against chiffre1h (2), as in the first
                ' form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculeseul2.chiffre5.Text = CStr(chiffre4b)
                        calculeseul2.chiffre6.Text = CStr(chiffre1h)
                        calculeseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculeseul2.chiffre5.Text = CStr(chiffre4b)
                            calculeseul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculeseul2.chiffre5.Text = CStr(chiffre1h)
                            calculeseul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculeseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculeseul2.chiffre5.Text = CStr(chiffre4b)
                            calculeseul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculeseul2.chiffre5.Text = CStr(chiffre1h)
                            calculeseul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculeseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculeseul2.chiffre5.Text = CStr(chiffre4b)
                            calculeseul2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calculeseul2.chiffre5.Text = CStr(chiffre1h)
                            calculeseul2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calculeseul2.signe3.Text = ":"

                    End If

                End If

                ' Missing neighbours are blanked the same way as in the first form.
                If trd2 = 0 Then
                    calculeseul2.chiffre3.Text = "/"
                    calculeseul2.chiffre4.Text = "/"
                    calculeseul2.resultat2.Text = "/"
                    calculeseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculeseul2.chiffre5.Text = "/"
                    calculeseul2.chiffre6.Text = "/"
                    calculeseul2.resultat3.Text = "/"
                    calculeseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculeseul2.total.Text = "/"
                    calculeseul2.total.Enabled = False
                End If

                ' Same multiplier prefixes as the first form, limited to the rows that have
                ' neighbours.
                If chiffremultiple = 1 Then
                    calculeseul2.m1.Text = CStr(nombrechiffre) + " x"
                    calculeseul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calculeseul2.m3.Text = CStr(nombrechiffre) + " x"
                        calculeseul2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calculeseul2.m5.Text = CStr(nombrechiffre) + " x"
                        calculeseul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If

        End If


        ' Below placement, tried only when both side snaps failed: the piece snaps 53 pixels under
        ' an anchor at the same Left.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the anchor's b edge is read. It is paired with this piece's
                                ' h number (2).
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Tolerance ±10 around Top = anchor.Top + 53 and Left =
                                ' anchor.Left. An anchor at Top 100 accepts drops with Top from
                                ' 143 to 163.
                                If triangle21_4.Top - ctrl.Top - 53 <= 10 And triangle21_4.Top - ctrl.Top - 53 >= -10 And triangle21_4.Left - ctrl.Left <= 10 And triangle21_4.Left - ctrl.Left >= -10 Then
                                    ' couleur 1 or 4 accepts the snap; any other value within
                                    ' tolerance sends the piece home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Exact snap so that the side-neighbour checks below can
                                        ' use = comparisons.
                                        triangle21_4.Top = ctrl.Top + 53
                                        triangle21_4.Left = ctrl.Left
                                        triangle21_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a below snap, the left neighbour is looked for at exactly Left-30 on the same
            ' Top, reading its d edge into chiffre3d.
            If trg3 = 1 Then


                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' A neighbour found here with couleur other than 3 or 4 undoes
                                    ' the snap and re-enables the piece.
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour, at exactly Left+30, reads its g edge. In this attempt it fills
            ' the third row through trh3 rather than a row for a piece above.
            If trg3 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle21_4.Left + 30 = ctrl3.Left And triangle21_4.Top = ctrl3.Top Then
                                        ' couleur 2 or 4 accepts it; any other value undoes the
                                        ' snap.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap guard once more for the below placement, against even-suffix pieces at the
            ' exact same spot.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                    triangle21_4.Enabled = True
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    triangle21_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the below snap. Row one is the anchor's b number against this piece's h
            ' number (2).
            If trg3 = 1 Then

                Dim calculeseul3 As New calculseul()
                calculeseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculeseul3.chiffre1.Text = CStr(chiffre2b)
                    calculeseul3.chiffre2.Text = CStr(chiffre1h)
                    calculeseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: chiffre2b = 1 against 2 gives 2 - 1.
                    If chiffre2b > chiffre1h Then
                        calculeseul3.chiffre1.Text = CStr(chiffre2b)
                        calculeseul3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculeseul3.chiffre1.Text = CStr(chiffre1h)
                        calculeseul3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculeseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculeseul3.chiffre1.Text = CStr(chiffre2b)
                        calculeseul3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculeseul3.chiffre1.Text = CStr(chiffre1h)
                        calculeseul3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculeseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculeseul3.chiffre1.Text = CStr(chiffre2b)
                        calculeseul3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calculeseul3.chiffre1.Text = CStr(chiffre1h)
                        calculeseul3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calculeseul3.signe1.Text = ":"

                End If

                ' Second row: the left neighbour's d number against this piece's g number (7).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculeseul3.chiffre3.Text = CStr(chiffre3d)
                        calculeseul3.chiffre4.Text = CStr(chiffre1g)
                        calculeseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul3.chiffre3.Text = CStr(chiffre3d)
                            calculeseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul3.chiffre3.Text = CStr(chiffre1g)
                            calculeseul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculeseul3.chiffre3.Text = CStr(chiffre3d)
                            calculeseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul3.chiffre3.Text = CStr(chiffre1g)
                            calculeseul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul3.chiffre3.Text = CStr(chiffre3d)
                            calculeseul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculeseul3.chiffre3.Text = CStr(chiffre1g)
                            calculeseul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculeseul3.signe2.Text = ":"

                    End If

                End If

                ' Third row: the right neighbour's g number against this piece's d number (5).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculeseul3.chiffre5.Text = CStr(chiffre4g)
                        calculeseul3.chiffre6.Text = CStr(chiffre1d)
                        calculeseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' With chiffre4g = 6 subtraction shows 6 - 5, and with chiffre4g = 3 it
                        ' shows 5 - 3.
                        If chiffre4g > chiffre1d Then
                            calculeseul3.chiffre5.Text = CStr(chiffre4g)
                            calculeseul3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculeseul3.chiffre5.Text = CStr(chiffre1d)
                            calculeseul3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculeseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculeseul3.chiffre5.Text = CStr(chiffre4g)
                            calculeseul3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculeseul3.chiffre5.Text = CStr(chiffre1d)
                            calculeseul3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculeseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculeseul3.chiffre5.Text = CStr(chiffre4g)
                            calculeseul3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calculeseul3.chiffre5.Text = CStr(chiffre1d)
                            calculeseul3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calculeseul3.signe3.Text = ":"

                    End If

                End If

                ' Unfilled rows are blanked and disabled as in the other two forms.
                If trd3 = 0 Then
                    calculeseul3.chiffre3.Text = "/"
                    calculeseul3.chiffre4.Text = "/"
                    calculeseul3.resultat2.Text = "/"
                    calculeseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculeseul3.chiffre5.Text = "/"
                    calculeseul3.chiffre6.Text = "/"
                    calculeseul3.resultat3.Text = "/"
                    calculeseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculeseul3.total.Text = "/"
                    calculeseul3.total.Enabled = False
                End If

                ' Multiplier prefixes, limited to the rows that have neighbours.
                If chiffremultiple = 1 Then
                    calculeseul3.m1.Text = CStr(nombrechiffre) + " x"
                    calculeseul3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calculeseul3.m3.Text = CStr(nombrechiffre) + " x"
                        calculeseul3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calculeseul3.m5.Text = CStr(nombrechiffre) + " x"
                        calculeseul3.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If

            End If


        End If

        ' No placement succeeded and nothing exited early, so the piece returns home. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_4.Top = triangle21_1.Top
            triangle21_4.Left = triangle21_1.Left
        End If

        ' Counts each successful drop. Any path that ended in Exit Sub never reaches this, so
        ' rejected or overlapping drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
