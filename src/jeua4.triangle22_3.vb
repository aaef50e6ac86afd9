' Handles the release of the draggable tile triangle22_3 on Panel1: it tries to snap the tile
' against an already placed tile and then builds arithmetic exercises from the numbers on the
' sides that touch. Three anchor branches are tried in turn, each only when the earlier ones found
' nothing: the tile right of an anchor, left of it, then above it. Once anchored, exact-position
' checks look for more placed neighbours, and an overlap check can still send the tile home.
' Colour and number lookups go through shared form fields: couleur1 or chiffre is set,
' couleur_triangle or chiffrage is called, and only then are couleur, chiffred, chiffreg or
' chiffreh read. A successful anchor opens a calculseul form filled according to operation and
' increments the placed-tile counter; any colour mismatch or overlap returns the tile to
' triangle22_2's position instead.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the tile, and the snapping below compares wherever the
    ''' tile sits at that moment against the positions of tiles already placed.
    ''' </summary>
    Private Sub triangle22_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_3.MouseUpEvent
        ' A right-button release hides this tile and shows triangle22_4 in front of it. The snapping
        ' checks below do not run for this tile on that release.
        If e.button = 2 Then
            Me.triangle22_3.Visible = False
            Me.triangle22_4.Visible = True
            Me.triangle22_4.BringToFront()
            ' Leaving here also leaves the tr flags, the counter and any open exercise form
            ' exactly as the previous release left them.
            Exit Sub
        End If
        ' The snapping logic below runs for any button but the right one. Only the left button
        ' clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = 0
        End If

        ' These nine flags are form-level fields, so they keep their values from the previous
        ' release; clearing them first stops a stale flag from opening an exercise form or
        ' incrementing the counter. Suffix 1, 2 and 3 match the three anchor branches; trgN marks
        ' that branch N snapped the tile, and trdN and trhN mark the extra contacts that branch
        ' found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this tile's own three sides, used as the second operand of each
        ' exercise row. chiffre1g is paired with a neighbour's d number, chiffre1d with a g
        ' number, and chiffre1b with an h number.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 2

        ' First anchor branch: the tile is released to the right of a placed tile. Candidate names
        ' are triangleA_B with A from 1 to 61 and B in 2, 4 or 6, giving 183 names, and each name
        ' is compared against every control in Panel1, so only even-suffixed tiles can act as
        ' anchors.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed, recognised by Enabled being False, count
                        ' here, and an anchor must also sit higher than socle1.Top minus one tile
                        ' height; the later exact-position checks drop this height condition.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so for
                            ' triangle22_4 the suffix is "22_4" and couleur1 becomes "coul22_4d".
                            ' The length of 12 only caps how much of the suffix is taken.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read only after this call, so couleur1 must be assigned
                            ' before it and the test must come after it.
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the spot 30 pixels right of
                            ' the candidate at the same Top. Example: candidate at Left 100, Top
                            ' 200 and tile released at Left 135, Top 205 gives 135 - 130 = 5 and
                            ' 205 - 200 = 5, both inside, so the tile snaps to Left 130, Top 200.
                            If Me.triangle22_3.Top - ctrl.Top <= 10 And Me.triangle22_3.Top - ctrl.Top >= -10 And Me.triangle22_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle22_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour test on the candidate's d entry: 1 or 4 accepts the
                                ' contact, any other value rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage works from the name just placed in chiffre, and
                                    ' its result is taken from chiffred immediately afterwards as
                                    ' the neighbour's number for row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snapped position is exact, Top equal to the anchor's and
                                    ' Left exactly 30 more, which is what lets the later contact
                                    ' and overlap checks compare with plain equality instead of a
                                    ' window.
                                    Me.triangle22_3.Top = ctrl.Top
                                    Me.triangle22_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same marker every
                                    ' search in this handler uses to recognise placed tiles; later
                                    ' reject paths set Enabled back to True for that reason.
                                    Me.triangle22_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near drop against a non-matching colour puts the tile back
                                    ' at triangle22_2's position and ends the handler before any
                                    ' form opens or the counter changes.
                                    Me.triangle22_3.Top = triangle22_2.Top
                                    Me.triangle22_3.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after an anchor was found. A placed even tile exactly 30 pixels to the right
        ' at the same Top is a second horizontal contact, read through its g entry.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If Me.triangle22_3.Left + 30 = ctrl2.Left And Me.triangle22_3.Top = ctrl2.Top Then
                                    ' 2 or 4 accepts the g entry. On a mismatch Enabled is
                                    ' restored along with the position, because the anchor step
                                    ' had already disabled the tile.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's operand in row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        Me.triangle22_3.Top = triangle22_2.Top
                                        Me.triangle22_3.Left = triangle22_2.Left
                                        Me.triangle22_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Vertical contact: Top grows downward, so a placed even tile whose Top is exactly 53 more
        ' at the same Left lies directly below, and it is read through its h entry.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If Me.triangle22_3.Top + 53 = ctrl3.Top And Me.triangle22_3.Left = ctrl3.Left Then
                                    ' 3 or 4 accepts the h entry; a mismatch returns and
                                    ' re-enables the tile as in the horizontal check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h becomes the neighbour's operand in row 3,
                                        ' paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        Me.triangle22_3.Top = triangle22_2.Top
                                        Me.triangle22_3.Left = triangle22_2.Left
                                        Me.triangle22_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the odd-suffixed names (B in 1, 3 or 5). It runs whether or not an
        ' anchor was found: a placed odd tile at exactly this tile's position sends the tile home,
        ' re-enables it and ends the handler, so no form opens and the counter is not touched.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle22_3 is itself in this odd
                            ' set and, once disabled by snapping, would always match its own
                            ' position.
                            If Me.triangle22_3.Top = ctrl4.Top And Me.triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then
                                Me.triangle22_3.Enabled = True
                                Me.triangle22_3.Top = triangle22_2.Top
                                Me.triangle22_3.Left = triangle22_2.Left
                                Me.triangle22_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form per successful anchor, created anew on each release. Row 1 always
        ' receives operands and a sign; rows 2 and 3 only when trd1 or trh1 is set, otherwise they
        ' are blanked further down. Show comes first, so the texts set afterwards appear on the
        ' already open form.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation picks the sign: 1 addition with the neighbour's number first, 2
            ' subtraction and 4 division with the larger number first, 3 multiplication in random
            ' order. For any other value nothing is written for this row.
            If operation = 1 Then
                calcul1.chiffre1.Text = CStr(chiffre2d)
                calcul1.chiffre2.Text = CStr(chiffre1g)
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The larger operand goes first so the difference shown is not negative; on a tie
                ' the Else branch shows the same two numbers. Example: chiffre2d 3 and chiffre1g 6
                ' gives chiffre1 "6" and chiffre2 "3".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)

                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Visual Basic's generator from the system timer before each
                ' draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Example: Rnd() of 0.7 gives 2.4, so mul is 2 and chiffre1g is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule, so with positive numbers the quotient
                ' is at least 1.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)

                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g number with this tile's d number, under the
            ' same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = CStr(chiffre3g)
                    calcul1.chiffre4.Text = CStr(chiffre1d)
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)

                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)

                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's h number with chiffre1b, again under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = CStr(chiffre4h)
                    calcul1.chiffre6.Text = CStr(chiffre1b)
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = CStr(chiffre4h)
                        calcul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1b)
                        calcul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = CStr(chiffre4h)
                        calcul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1b)
                        calcul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = CStr(chiffre4h)
                        calcul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1b)
                        calcul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If


            ' A row without a contact gets "/" in both operands and its result, and its result box
            ' is disabled so nothing can be entered there.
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
            ' total is blanked and disabled only when both extra rows are empty, leaving row 1 as
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operands get a label made of
            ' nombrechiffre followed by " x", so a value of 3 reads "3 x"; m1 and m2 belong to row
            ' 1, m3 and m4 to row 2, m5 and m6 to row 3.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = CStr(nombrechiffre) + " x"
                calcul1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = CStr(nombrechiffre) + " x"
                    calcul1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = CStr(nombrechiffre) + " x"
                    calcul1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Second anchor branch, tried only when the first found nothing: the tile is released to
        ' the left of a placed even tile. The window is centred 30 pixels left of the candidate,
        ' and the candidate's g entry is tested, 2 or 4 accepting.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: candidate at Left 100, Top 200 and tile at Left 62, Top
                                ' 196 gives 62 - 70 = -8 and 196 - 200 = -4, both inside the
                                ' window, so the tile snaps to Left 70, Top 200.
                                If Me.triangle22_3.Top - ctrl.Top <= 10 And Me.triangle22_3.Top - ctrl.Top >= -10 And Me.triangle22_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle22_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle22_3.Top = ctrl.Top
                                        Me.triangle22_3.Left = ctrl.Left - 30
                                        Me.triangle22_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        Me.triangle22_3.Top = triangle22_2.Top
                                        Me.triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile left of its anchor, a further placed even tile exactly 30 pixels to
            ' its left at the same Top is tested through its d entry, 1 or 4 accepting, and its
            ' number goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle22_3.Left - 30 = ctrl2.Left And Me.triangle22_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle22_3.Top = triangle22_2.Top
                                            Me.triangle22_3.Left = triangle22_2.Left
                                            Me.triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same downward contact as in the first branch: a tile 53 pixels lower at the same
            ' Left, h entry 3 or 4, number into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If Me.triangle22_3.Top + 53 = ctrl3.Top And Me.triangle22_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            ' chiffre4h is shared with the first branch, but at
                                            ' most one anchor branch runs per release, so when
                                            ' trh2 is set row 3 shows the value read during this
                                            ' release.
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle22_3.Top = triangle22_2.Top
                                            Me.triangle22_3.Left = triangle22_2.Left
                                            Me.triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as before; inside this branch it can also send the tile home when
            ' no anchor was found but the tile lies exactly on a placed odd tile.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle22_3.Top = ctrl4.Top And Me.triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then
                                    Me.triangle22_3.Enabled = True
                                    Me.triangle22_3.Top = triangle22_2.Top
                                    Me.triangle22_3.Left = triangle22_2.Left
                                    Me.triangle22_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 mirrors calcul1 with the horizontal sides swapped: row 1 pairs the anchor's
            ' g number with chiffre1d, row 2 pairs the far-left neighbour's d number with
            ' chiffre1g, and row 3 is built the same way.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = CStr(chiffre2g)
                    calcul2.chiffre2.Text = CStr(chiffre1d)
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2g 7 and chiffre1d 5 gives chiffre1 "7" and
                    ' chiffre2 "5"; with chiffre2g 2 the order flips to "5" then "2".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = CStr(chiffre2g)
                        calcul2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul2.chiffre1.Text = CStr(chiffre1d)
                        calcul2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = CStr(chiffre3d)
                        calcul2.chiffre4.Text = CStr(chiffre1g)
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)

                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = CStr(chiffre3d)
                            calcul2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul2.chiffre3.Text = CStr(chiffre1g)
                            calcul2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = CStr(chiffre4h)
                        calcul2.chiffre6.Text = CStr(chiffre1b)
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = CStr(chiffre4h)
                            calcul2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul2.chiffre5.Text = CStr(chiffre1b)
                            calcul2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same rules as calcul1, now driven by trd2 and trh2.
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
                    calcul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If

        End If
        ' Third anchor branch, tried only when neither horizontal branch anchored: the tile is
        ' released above a placed even tile, and the candidate's h entry is tested, 3 or 4
        ' accepting.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 to Top - ctrl.Top measures the distance from the spot
                                ' 53 pixels above the candidate. Example: candidate at Top 300,
                                ' Left 120 and tile at Top 240, Left 125 gives 240 - 300 + 53 = -7
                                ' and 125 - 120 = 5, so the tile snaps to Top 247, Left 120.
                                If Me.triangle22_3.Top - ctrl.Top + 53 <= 10 And Me.triangle22_3.Top - ctrl.Top + 53 >= -10 And Me.triangle22_3.Left - ctrl.Left <= 10 And Me.triangle22_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        Me.triangle22_3.Top = ctrl.Top - 53
                                        Me.triangle22_3.Left = ctrl.Left
                                        Me.triangle22_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle22_3.Top = triangle22_2.Top
                                        Me.triangle22_3.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After an upward anchor, both horizontal sides are tried: a placed tile exactly 30
            ' pixels left is read through its d entry into chiffre3d, and one exactly 30 pixels
            ' right through its g entry into chiffre3g; either sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle22_3.Left - 30 = ctrl2.Left And Me.triangle22_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle22_3.Top = triangle22_2.Top
                                            Me.triangle22_3.Left = triangle22_2.Left
                                            Me.triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If Me.triangle22_3.Left + 30 = ctrl3.Left And Me.triangle22_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle22_3.Top = triangle22_2.Top
                                            Me.triangle22_3.Left = triangle22_2.Left
                                            Me.triangle22_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check again, run after the upward search whether or not it anchored.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle22_3.Top = ctrl4.Top And Me.triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then
                                    Me.triangle22_3.Enabled = True
                                    Me.triangle22_3.Top = triangle22_2.Top
                                    Me.triangle22_3.Left = triangle22_2.Left
                                    Me.triangle22_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul3's row 1 pairs chiffre2h, the number from the anchor's h side below, with
            ' chiffre1b; row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = CStr(chiffre2h)
                    calcul3.chiffre2.Text = CStr(chiffre1b)
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2h 4 and chiffre1b 2 gives chiffre1 "4" and
                    ' chiffre2 "2".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = CStr(chiffre2h)
                        calcul3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul3.chiffre1.Text = CStr(chiffre1b)
                        calcul3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = CStr(chiffre3d)
                        calcul3.chiffre4.Text = CStr(chiffre1g)
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = CStr(chiffre3d)
                            calcul3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul3.chiffre3.Text = CStr(chiffre1g)
                            calcul3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = CStr(chiffre4h)
                        calcul3.chiffre6.Text = CStr(chiffre1b)
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = CStr(chiffre4h)
                            calcul3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul3.chiffre5.Text = CStr(chiffre1b)
                            calcul3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a contact are blanked and disabled exactly as in the other two
                ' forms.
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
                    calcul3.m1.Text = CStr(nombrechiffre) + " x"
                    calcul3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = CStr(nombrechiffre) + " x"
                        calcul3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = CStr(nombrechiffre) + " x"
                        calcul3.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If

            End If
        End If

        ' Each successful anchor counts as one placed tile, whichever branch found it, and the
        ' running total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

        ' A release that anchored nowhere puts the tile back at triangle22_2's position; Enabled
        ' is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle22_3.Top = triangle22_2.Top
            Me.triangle22_3.Left = triangle22_2.Left
        End If

    End Sub

End Class
