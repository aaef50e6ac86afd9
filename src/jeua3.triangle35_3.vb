' Handles the release of the draggable piece triangle35_3 on Panel1. A right click swaps it for
' triangle35_4. Any other button makes the piece try to attach to an already placed piece in one
' of three positions, tried in this order: 30 pixels right of it, 30 pixels left of it, or 53
' pixels above it. Each check looks placed pieces up by name, puts a key in couleur1 or chiffre,
' calls couleur_triangle or chiffrage, and then reads couleur or chiffred/chiffreg/chiffreh, so
' these form-level fields carry data between the calls. After a snap, exact-offset scans count
' further touching neighbours, and an overlap scan can undo the move. A calculseul form is then
' filled with one number pair and sign per touching edge, and compteurtriangle goes up. Any
' rejection sends the piece back to triangle35_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle35_3. It reads and writes form-level state: the
    ''' nine tr* flags, the chiffre* numbers, couleur1/couleur and chiffre, which it shares with
    ''' couleur_triangle and chiffrage, and also gauche, compteurtriangle and the piece's own
    ''' Enabled and position. A piece left with Enabled = False counts as placed, both here and in
    ''' the scans this handler runs over other pieces. For that reason, the rejection paths in the
    ''' neighbour and overlap scans set Enabled back to True.
    ''' </summary>
    Private Sub triangle35_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_3.MouseUpEvent
        ' On a right click, triangle35_4 takes this piece's place on screen. The placement checks
        ' below do not run for triangle35_3.
        If e.button = 2 Then

            ' Exit Sub here returns before the flags are reset below, so trg1 and the other flags
            ' keep whatever the previous release left in them.
            triangle35_3.Visible = False
            triangle35_4.Visible = True
            triangle35_4.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown, but any button other than 2 falls through to the
        ' placement logic below.
        If e.button = 1 Then

            '…………………………………………synchronisation du déplacer du triangle et de la souris
            _mouseDown = False
        End If


        ' All nine attach flags are zeroed on each release, so a previous drop cannot make this
        ' one look attached. trg1/trd1/trh1 belong to the right-of-anchor attempt, trg2/trd2/trh2
        ' to the left-of-anchor attempt, and trg3/trd3/trh3 to the above-anchor attempt. The first
        ' flag of each trio marks the snap itself; the other two mark extra touching neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the numbers on this piece's edges. 9 is paired with a neighbour lying to the
        ' left (the anchor in the first attempt), 4 with a neighbour to the right, and 3 with the
        ' piece below.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 3


        ' First attempt: every placed piece with an even suffix is a possible anchor, and this
        ' piece snaps 30 pixels to its right. The names run triangle1_2, triangle1_4, triangle1_6
        ' up to triangle61_6, which is 183 names. Each name walks the whole Panel1.Controls
        ' collection, so the cost grows with both counts.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Mid(triangle, 9, 12) returns everything after the eight characters of
                ' "triangle", because 12 characters is longer than any suffix built here. For
                ' triangle12_4 it yields 12_4, which makes the key coul12_4d on the next lines.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only placed controls (Enabled = False) lying more than one piece height
                        ' above socle1's top can be anchors. With socle1.Top at 500 and
                        ' triangle1_1.Height at 50, an anchor needs a Top below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The "d" suffix is used for the anchor whose right-hand neighbour
                            ' this piece becomes, since the piece lands at anchor Left + 30.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read only after this call. The call runs for each placed
                            ' anchor found, before the distance test, not only for the one the
                            ' piece is dropped near.
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels on each axis of the snap target
                            ' (anchor Left + 30, anchor Top). For an anchor at Left 100, Top 200,
                            ' a release at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 =
                            ' -5, both inside ±10, so the piece snaps. At Left 141 the difference
                            ' is 11 and this anchor is skipped.
                            If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left + 30) <= 10 And triangle35_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this edge, colours 2 and 4 accept the piece. Left-edge keys
                                ' accept 1 or 4 and bottom-edge keys 3 or 4, so 4 passes every
                                ' edge. Any other value for a close anchor rejects the drop
                                ' outright.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The key for chiffrage is built the same way as the colour
                                    ' key, and the number is read from chiffred straight after the
                                    ' call.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap copies the anchor's Top and puts Left exactly 30
                                    ' past it. This lets the later neighbour and overlap scans use
                                    ' exact equality instead of a tolerance. Enabled = False then
                                    ' marks the piece as placed.
                                    triangle35_3.Top = ctrl.Top

                                    triangle35_3.Left = ctrl.Left + 30
                                    triangle35_3.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A close anchor of the wrong colour sends the piece back to
                                    ' triangle35_2's position and ends the handler at once, even
                                    ' if a later anchor in the loop order would have matched.
                                    ' Neither the calculseul form nor the counter is reached on
                                    ' this path.
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next

        ' After a right-of-anchor snap, this looks for a placed piece touching the piece's other
        ' side. The test is exact because the piece now sits on the anchor's coordinates, so a
        ' neighbour off by a single pixel is not counted.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour found here lies to this piece's right, so its "g"
                                ' key is looked up.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' With this piece snapped at Left 130, Top 200, only a placed
                                ' piece at Left 160, Top 200 qualifies.
                                If triangle35_3.Left + 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        ' A touching neighbour of the wrong colour undoes the
                                        ' snap. Enabled goes back to True because the piece was
                                        ' disabled when it snapped and would otherwise still count
                                        ' as placed for later scans.
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' A placed piece exactly 53 pixels lower with the same Left counts as touching this
        ' piece's bottom edge. For a piece at Top 200, that means a neighbour at Top 253. A match
        ' sets trh1 and stores the neighbour's number in the shared chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' This is the same undo as for the side neighbour: back to
                                        ' triangle35_2's position, re-enabled, and the handler
                                        ' ends.
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Overlap guard over the odd-suffixed names (triangle1_1, triangle1_3, triangle1_5 up to
        ' triangle61_5). If a placed piece sits at exactly this piece's Top and Left, the drop is
        ' undone. The guard runs whether or not the first attempt snapped, and its Exit Sub also
        ' skips the second and third attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle35_3 is itself in this list
                            ' (h = 35, i = 3). Once snapped, it is disabled at its own position,
                            ' so without the test every snap would undo itself.
                            If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                triangle35_3.Enabled = True

                                triangle35_3.Top = triangle35_2.Top
                                triangle35_3.Left = triangle35_2.Left
                                triangle35_3.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next


        ' The form opens only if the first attempt snapped. Show is called before any label is
        ' set, so the rows are filled on a form that is already displayed. Each snapping release
        ' creates a new calculseul instance.
        If trg1 = 1 Then


            Dim calculseul As New calculseul
            calculseul.Show()

            ' operation picks the sign written on the form: 1 gives "+", 2 "-", 3 "x", 4 ":". The
            ' first row pairs the anchor's chiffre2d with this piece's chiffre1g (9). Any other
            ' operation value leaves chiffre1, chiffre2 and signe1 as the form created them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' For subtraction the larger number goes first. With a neighbour number of 5
                ' against 9, the row reads 9 - 5.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.73 gives Int(2.46) = 2, and Rnd 0.2 gives
                ' Int(1.4) = 1. The result only decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 3 and 9 are shown as 9 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' The second row is filled only when a neighbour touched the far side (trd1). It pairs
            ' that neighbour's chiffre3g with this piece's chiffre1d (4), using the same ordering
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If

            End If


            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b (3). With
            ' operation 2 and a neighbour value of 7, it reads 7 - 3.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If

            End If

            ' A row with no touching neighbour shows "/" in both operands and the result box. The
            ' result box is disabled so it cannot take input.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when both extra rows are absent. With
            ' either one present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand label in use gets nombrechiffre followed by "
            ' x"; a nombrechiffre of 3 shows "3 x". m1 and m2 get it whenever this block runs, and
            ' m3–m6 only for rows that were filled.
            If chiffremultiple = 1 Then

                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Second attempt, tried only when the first did not snap. It uses the same anchor scan,
        ' but the target is 30 pixels to the anchor's left, and it uses the anchor's "g" key with
        ' colours 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For an anchor at Left 100, Top 200, the target Left is 70, so a
                                ' release at Left 63, Top 204 differs by -7 and 4 and snaps.
                                If triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left - 30) <= 10 And triangle35_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle35_3.Top = ctrl.Top

                                        triangle35_3.Left = ctrl.Left - 30

                                        triangle35_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, and this handler never sets it
                                        ' back to 0.
                                        gauche = 1
                                    Else
                                        ' A close anchor of the wrong colour ends the handler
                                        ' here, so the third attempt is never tried for this
                                        ' release.
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After a left-of-anchor snap, the piece touching the opposite side is the one exactly
            ' 30 pixels further left. A piece at Left 70 matches a neighbour at Left 40 with the
            ' same Top. That neighbour's "d" key is checked, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1
                                        Else
                                            ' Undoes the snap as in the first attempt, re-enabling
                                            ' the piece so it no longer counts as placed.
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The lower-neighbour check is the same as in the first attempt: exactly 53 pixels
            ' down, same Left, colours 3 or 4. It writes the shared chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The overlap guard runs again after the second attempt, with the same self-exclusion.
            ' A snap onto a spot already taken by an odd-suffixed placed piece is therefore
            ' undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = True

                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' The form is filled as in the first attempt, but the pairs are mirrored: the anchor's
            ' chiffre2g meets this piece's chiffre1d (4), and a far-side neighbour's chiffre3d
            ' meets chiffre1g (9).
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()


                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' With operation 2 and a chiffre2g of 6, 6 > 4, so the row reads 6 - 4.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If


                ' The third row is filled the same way as in the first attempt, using the lower
                ' neighbour's chiffre4h against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' The blanking rules are those of the first attempt, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, tried only when neither side snap happened. Here the anchor must lie
        ' below, so this piece snaps 53 pixels above it, using the anchor's "h" key and colours 3
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The + 53 shifts the target upward. For an anchor at Top 200,
                                ' Left 100, a release at Top 150, Left 104 gives 150 - 200 + 53 =
                                ' 3 and 104 - 100 = 4, both inside ±10.
                                If triangle35_3.Top - ctrl.Top + 53 <= 10 And triangle35_3.Top - ctrl.Top + 53 >= -10 And triangle35_3.Left - ctrl.Left <= 10 And triangle35_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh


                                        ' Top is set 53 above the anchor, which is the same
                                        ' spacing the other attempts test with Top + 53 for a
                                        ' lower neighbour.
                                        triangle35_3.Top = ctrl.Top - 53

                                        triangle35_3.Left = ctrl.Left
                                        triangle35_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now above its anchor, a placed piece exactly 30 pixels to the left
            ' sets trd3. It is checked through its "d" key, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' A placed piece exactly 30 pixels to the right with colour 1 or 4 also sets trd3,
            ' storing its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle35_3.Left + 30 = ctrl3.Left And triangle35_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg


                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Overlap guard for the third attempt, identical to the earlier two.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3" Then
                                    triangle35_3.Enabled = True

                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    triangle35_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The first row pairs the anchor below (chiffre2h) with this piece's chiffre1b (3).
            ' The second row uses chiffre3d against chiffre1g (9).
            If trg3 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()


                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If


                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' The blanking rules are those of the other attempts, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because each later attempt runs only when
        ' the earlier ones did not snap. A successful drop therefore adds exactly one to
        ' compteurtriangle, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, so the piece goes back to triangle35_2's position. Enabled needs no
        ' reset here: every place that disables the piece also sets one of these three flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle35_3.Top = triangle35_2.Top
            triangle35_3.Left = triangle35_2.Left

        End If


    End Sub

End Class
