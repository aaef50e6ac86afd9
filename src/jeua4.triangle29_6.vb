' Handles the release of the draggable piece triangle29_6 on Panel1. It tries to snap the piece
' against a piece already placed there, checks that the touching edges carry compatible codes, and
' on success opens a calculseul form with one to three arithmetic rows built from the edge
' numbers. Placement is tried in a fixed order: to the right of a placed piece, then to its left,
' then below it; each later mode runs only if the earlier ones found nothing. The handler shares
' form-level fields with couleur_triangle and chiffrage: it sets couleur1 or chiffre before each
' call and reads couleur, chiffred, chiffreg or chiffreb afterwards. Every rejection sends the
' piece back to triangle29_1's position and leaves before a form is opened or the counter changes.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placed pieces are recognised only by Enabled = False, because a snapped piece is disabled
    ''' below, so every scan here matches only controls already fixed in place. Candidates are found
    ''' by building names triangleN_M for N from 1 to 61 and comparing each one against every
    ''' control in Panel1, so each scan walks the whole panel 183 times.
    ''' </summary>
    Private Sub triangle29_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_6.MouseUpEvent
        ' The right button hides this piece and shows triangle29_1 on top. The handler leaves here,
        ' so the snap logic below does not run on triangle29_6 afterwards.
        If e.button = 2 Then
            triangle29_6.Visible = False
            triangle29_1.Visible = True
            triangle29_1.BringToFront()
            Exit Sub

        End If

        ' Only a left-button release ends the drag; the placement search below runs for any button
        ' but the right one.
        If e.button = 1 Then _mouseDown = False
        ' These shared flags record, for each placement mode (1 right, 2 left, 3 below), whether
        ' the main snap (trg) and the two extra neighbours (trd, trh) matched; trd and trh decide
        ' rows 2 and 3 of the form. They are not locals, so they must be cleared here or an
        ' earlier release would carry over into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the edge numbers of this piece. chiffre1g is paired with the d number of a
        ' piece on its left, chiffre1d with the g number of a piece on its right, and chiffre1h
        ' with the b number of a piece 53 pixels above it.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 3

        ' Mode 1 looks for a placed piece that this piece can sit 30 pixels to the right of. Only
        ' odd-suffixed names are built here (b takes 1, 3 and 5).
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A snap is considered only while this piece's top is above socle1's top
                        ' by more than triangle1_1's height; lower drops match nothing in any of
                        ' the three first-pass scans.
                        If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle12_3 couleur1 becomes "coul12_3d". couleur_triangle runs
                            ' before the distance test, so couleur is refreshed for every placed
                            ' piece scanned, not only for the nearby one.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The target spot is 30 pixels right of ctrl at the same top, with 10
                            ' pixels of slack each way. A drop at Left = ctrl.Left + 36 and Top =
                            ' ctrl.Top - 4 passes (offsets 6 and -4), while one at ctrl.Left + 41
                            ' fails.
                            If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And triangle29_6.Left - (ctrl.Left + 30) <= 10 And triangle29_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only d codes 2 and 4 accept this piece on that side. Any other
                                ' code rejects the drop outright, without trying modes 2 and 3.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same coulN_Md key, and its d number,
                                    ' read from chiffred, becomes row 1's partner for chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact offset because the neighbour
                                    ' tests below compare positions with = rather than a range.
                                    ' Disabling it marks it as placed in the same sense these
                                    ' scans use.
                                    triangle29_6.Top = ctrl.Top
                                    triangle29_6.Left = ctrl.Left + 30
                                    triangle29_6.Enabled = False
                                    ' The scan does not stop here. If a later placed piece also
                                    ' qualifies, the snap is redone against that piece and
                                    ' chiffre2d takes its value.
                                    trg1 = 1

                                Else
                                    ' The piece returns to triangle29_1's coordinates, where the
                                    ' right-click swap shows that piece. Exit Sub skips the form
                                    ' and the counter, so a mismatched side cancels the whole
                                    ' release.
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' Right-hand neighbour: a placed piece exactly 30 pixels further right on the same row
        ' must carry a g code of 1 or 4, and its g number, kept in chiffre3g, fills row 2. If no
        ' piece is there, trd1 stays at 0 and the row is blanked later.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The test uses equality, not a range, so the neighbour is found
                                ' only if it sits on the exact 30-pixel step, which holds for
                                ' pieces that were themselves snapped.
                                If triangle29_6.Left + 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the piece, so it is
                                        ' re-enabled as well as moved back. A mismatched neighbour
                                        ' undoes the main snap too.
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Vertical neighbour: a placed piece exactly 53 pixels higher at the same Left must carry
        ' a b code of 3 or 4, and its b number fills row 3. For example, with this piece at Top
        ' 200, the match is a piece at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' Overlap guard: even-suffixed names (_2, _4, _6) are checked for a placed piece at
        ' exactly this position. The name test skips triangle29_6 itself, which is also disabled
        ' after a snap and would otherwise always collide. The guard runs whether or not mode 1
        ' snapped, and after the neighbour checks, so it can cancel a snap whose edges had
        ' matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                triangle29_6.Enabled = True
                                triangle29_6.Top = triangle29_1.Top
                                triangle29_6.Left = triangle29_1.Left
                                triangle29_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next


        ' The form is shown before its labels are filled. Show is non-modal, so the assignments
        ' below still reach it, and every accepted release opens a new instance.
        If trg1 = 1 Then
            Dim p As New calculseul
            p.Show()


            ' Row 1 pairs the snapped-to piece's d number with chiffre1g. Operation 1 keeps the
            ' neighbour's number first, and an operation value outside 1 to 4 leaves chiffre1,
            ' chiffre2 and signe1 untouched.
            If operation = 1 Then

                p.chiffre1.Text = chiffre2d
                p.chiffre2.Text = chiffre1g
                p.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' For operations 2 and 4 the larger value goes first: with chiffre2d 5 and
                ' chiffre1g 7 the row reads 7 - 5 (or 7 : 5), and with 9 it reads 9 - 7.
                If chiffre2d > chiffre1g Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else

                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If

                p.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int
                ' truncates it to 1 or 2 with about equal chance. A 1 keeps the neighbour's number
                ' first and a 2 swaps the operands; Randomize reseeds from the system timer each
                ' time.
                mul = CInt(Int((2 * Rnd()) + 1))

                If mul = 1 Then

                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else

                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If

                p.signe1.Text = "x"
            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then
                    p.chiffre1.Text = chiffre2d
                    p.chiffre2.Text = chiffre1g
                Else

                    p.chiffre1.Text = chiffre1g
                    p.chiffre2.Text = chiffre2d
                End If

                p.signe1.Text = ":"
            End If

            ' Row 2 pairs chiffre3g from the right-hand neighbour with chiffre1d, using the same
            ' ordering rules per operation as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    p.chiffre3.Text = chiffre3g
                    p.chiffre4.Text = chiffre1d
                    p.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else

                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If

                    p.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then

                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else

                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If

                    p.signe2.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        p.chiffre3.Text = chiffre3g
                        p.chiffre4.Text = chiffre1d
                    Else

                        p.chiffre3.Text = chiffre1d
                        p.chiffre4.Text = chiffre3g
                    End If

                    p.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs chiffre4b from the piece above with chiffre1h, again with the same
            ' ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    p.chiffre5.Text = chiffre4b
                    p.chiffre6.Text = chiffre1h
                    p.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else

                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If

                    p.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then

                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else

                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If

                    p.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then
                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                    Else

                        p.chiffre5.Text = chiffre1h
                        p.chiffre6.Text = chiffre4b
                    End If

                    p.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour gets "/" in its operands and its answer box, and
            ' the box is disabled so that only existing rows can be answered.
            If trd1 = 0 Then
                p.chiffre3.Text = "/"
                p.chiffre4.Text = "/"
                p.resultat2.Text = "/"
                p.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                p.chiffre5.Text = "/"
                p.chiffre6.Text = "/"
                p.resultat3.Text = "/"
                p.resultat3.Enabled = False

            End If
            ' The total is disabled only when both extra rows are missing, which leaves a single
            ' operation to answer.
            If trd1 = 0 And trh1 = 0 Then
                p.total.Text = "/"
                p.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each shown operand gets an "N x" prefix from
            ' nombrechiffre; for example, nombrechiffre 3 gives "3 x". m1 and m2 always go with
            ' row 1, and m3 to m6 only with rows that exist.
            If chiffremultiple = 1 Then
                p.m1.Text = CStr(nombrechiffre) + " x"

                p.m2.Text = CStr(nombrechiffre) + " x"

                If trd1 = 1 Then
                    p.m3.Text = CStr(nombrechiffre) + " x"
                    p.m4.Text = CStr(nombrechiffre) + " x"
                End If

                If trh1 = 1 Then

                    p.m5.Text = CStr(nombrechiffre) + " x"

                    p.m6.Text = CStr(nombrechiffre) + " x"
                End If

            End If


        End If


        ' Mode 2 is tried only when mode 1 found nothing. This piece sits 30 pixels to the left of
        ' a placed piece, so that piece's g code (1 or 4) and g number are used, paired with this
        ' piece's chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is ctrl.Left - 30 with 10 pixels of slack on both
                                ' axes. For example, with ctrl.Left 300, Left values from 260 to
                                ' 280 pass.
                                If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And triangle29_6.Left - (ctrl.Left - 30) <= 10 And triangle29_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_6.Top = ctrl.Top
                                        triangle29_6.Left = ctrl.Left - 30
                                        triangle29_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        ' As in mode 1, a mismatched edge on the main snap leaves
                                        ' at once, so mode 3 is never tried after it.
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Left-hand neighbour: a placed piece exactly 30 pixels further left must carry a d
            ' code of 2 or 4, and its d number, kept in chiffre3d, is row 2's partner for
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The vertical neighbour check is the same as in mode 1: a piece exactly 53 pixels
            ' above with a b code of 3 or 4, feeding chiffre4b into row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This overlap guard sits outside the trg2 test, so it runs even when mode 2 did not
            ' snap, and a drop landing exactly on a placed even-suffixed piece is sent back here
            ' too.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' In mode 2's form, row 1 is chiffre2g against chiffre1d, row 2 is chiffre3d against
            ' chiffre1g, and row 3 is chiffre4b against chiffre1h. The ordering rules for each
            ' operation match mode 1's.
            If trg2 = 1 Then
                Dim p As New calculseul
                p.Show()

                If operation = 1 Then

                    p.chiffre1.Text = chiffre2g
                    p.chiffre2.Text = chiffre1d
                    p.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2g > chiffre1d Then
                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else

                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If

                    p.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' This uses the same 1-or-2 draw as mode 1. Each row draws separately, so the
                    ' operand order can differ from row to row.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then

                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else

                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If

                    p.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        p.chiffre1.Text = chiffre2g
                        p.chiffre2.Text = chiffre1d
                    Else

                        p.chiffre1.Text = chiffre1d
                        p.chiffre2.Text = chiffre2g
                    End If

                    p.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        p.chiffre3.Text = chiffre3d
                        p.chiffre4.Text = chiffre1g
                        p.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else

                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If

                        p.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then

                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else

                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If

                        p.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            p.chiffre3.Text = chiffre3d
                            p.chiffre4.Text = chiffre1g
                        Else

                            p.chiffre3.Text = chiffre1g
                            p.chiffre4.Text = chiffre3d
                        End If

                        p.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then

                    If operation = 1 Then

                        p.chiffre5.Text = chiffre4b
                        p.chiffre6.Text = chiffre1h
                        p.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4b > chiffre1h Then
                            p.chiffre5.Text = chiffre4b
                            p.chiffre6.Text = chiffre1h
                        Else

                            p.chiffre5.Text = chiffre1h
                            p.chiffre6.Text = chiffre4b
                        End If

                        p.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then

                            p.chiffre5.Text = chiffre4b
                            p.chiffre6.Text = chiffre1h
                        Else

                            p.chiffre5.Text = chiffre1h
                            p.chiffre6.Text = chiffre4b
                        End If

                        p.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then
                            p.chiffre5.Text = chiffre4b
                            p.chiffre6.Text = chiffre1h
                        Else

                            p.chiffre5.Text = chiffre1h
                            p.chiffre6.Text = chiffre4b
                        End If

                        p.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours are blanked, and the total disabled, exactly as in mode 1.
                If trd2 = 0 Then
                    p.chiffre3.Text = "/"
                    p.chiffre4.Text = "/"
                    p.resultat2.Text = "/"
                    p.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    p.chiffre5.Text = "/"
                    p.chiffre6.Text = "/"
                    p.resultat3.Text = "/"
                    p.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    p.total.Text = "/"
                    p.total.Enabled = False

                End If

                ' The "N x" prefixes follow the same rows-that-exist rule as in mode 1.
                If chiffremultiple = 1 Then
                    p.m1.Text = CStr(nombrechiffre) + " x"

                    p.m2.Text = CStr(nombrechiffre) + " x"

                    If trd2 = 1 Then
                        p.m3.Text = CStr(nombrechiffre) + " x"
                        p.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh2 = 1 Then
                        p.m5.Text = CStr(nombrechiffre) + " x"

                        p.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If
        End If


        ' Mode 3 is tried only when neither side snap worked. This piece goes 53 pixels below a
        ' placed piece, matching that piece's b code (3 or 4) and b number against chiffre1h.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The vertical distance is measured after removing the 53-pixel
                                ' offset. With ctrl.Top 100, Top values from 143 to 163 pass, and
                                ' the piece is then set to exactly 153.
                                If triangle29_6.Top - ctrl.Top - 53 <= 10 And triangle29_6.Top - ctrl.Top - 53 >= -10 And triangle29_6.Left - ctrl.Left <= 10 And triangle29_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle29_6.Top = ctrl.Top + 53
                                        triangle29_6.Left = ctrl.Left
                                        triangle29_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Left-hand neighbour on the new row: a piece exactly 30 pixels left with a d code of
            ' 2 or 4, giving chiffre3d for row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour: a piece exactly 30 pixels right with a g code of 1 or 4,
            ' giving chiffre4g for row 3 against chiffre1d. There is no piece-above check here,
            ' because the piece snapped to is the one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle29_6.Left + 30 = ctrl3.Left And triangle29_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This overlap guard is the same as in the other modes. It runs after the neighbour
            ' checks, so an overlap cancels a snap whose edges had already matched.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 3's form is kept in p3. Row 1 is chiffre2b against chiffre1h, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim p3 As New calculseul
                p3.Show()

                If operation = 1 Then

                    p3.chiffre1.Text = chiffre2b
                    p3.chiffre2.Text = chiffre1h
                    p3.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2b > chiffre1h Then
                        p3.chiffre1.Text = chiffre2b
                        p3.chiffre2.Text = chiffre1h
                    Else

                        p3.chiffre1.Text = chiffre1h
                        p3.chiffre2.Text = chiffre2b
                    End If

                    p3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then

                        p3.chiffre1.Text = chiffre2b
                        p3.chiffre2.Text = chiffre1h
                    Else

                        p3.chiffre1.Text = chiffre1h
                        p3.chiffre2.Text = chiffre2b
                    End If

                    p3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                        p3.chiffre1.Text = chiffre2b
                        p3.chiffre2.Text = chiffre1h
                    Else

                        p3.chiffre1.Text = chiffre1h
                        p3.chiffre2.Text = chiffre2b
                    End If

                    p3.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If operation = 1 Then

                        p3.chiffre3.Text = chiffre3d
                        p3.chiffre4.Text = chiffre1g
                        p3.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            p3.chiffre3.Text = chiffre3d
                            p3.chiffre4.Text = chiffre1g
                        Else

                            p3.chiffre3.Text = chiffre1g
                            p3.chiffre4.Text = chiffre3d
                        End If

                        p3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then

                            p3.chiffre3.Text = chiffre3d
                            p3.chiffre4.Text = chiffre1g
                        Else

                            p3.chiffre3.Text = chiffre1g
                            p3.chiffre4.Text = chiffre3d
                        End If

                        p3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            p3.chiffre3.Text = chiffre3d
                            p3.chiffre4.Text = chiffre1g
                        Else

                            p3.chiffre3.Text = chiffre1g
                            p3.chiffre4.Text = chiffre3d
                        End If

                        p3.signe2.Text = ":"
                    End If
                End If


                ' Unlike modes 1 and 2, row 3 here comes from the right-hand neighbour rather than
                ' from a piece above.
                If trh3 = 1 Then

                    If operation = 1 Then

                        p3.chiffre5.Text = chiffre4g
                        p3.chiffre6.Text = chiffre1d
                        p3.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4g > chiffre1d Then
                            p3.chiffre5.Text = chiffre4g
                            p3.chiffre6.Text = chiffre1d
                        Else

                            p3.chiffre5.Text = chiffre1d
                            p3.chiffre6.Text = chiffre4g
                        End If

                        p3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then

                            p3.chiffre5.Text = chiffre4g
                            p3.chiffre6.Text = chiffre1d
                        Else

                            p3.chiffre5.Text = chiffre1d
                            p3.chiffre6.Text = chiffre4g
                        End If

                        p3.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                            p3.chiffre5.Text = chiffre4g
                            p3.chiffre6.Text = chiffre1d
                        Else

                            p3.chiffre5.Text = chiffre1d
                            p3.chiffre6.Text = chiffre4g
                        End If

                        p3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and the total disabled by the same rules as in modes 1
                ' and 2.
                If trd3 = 0 Then
                    p3.chiffre3.Text = "/"
                    p3.chiffre4.Text = "/"
                    p3.resultat2.Text = "/"
                    p3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    p3.chiffre5.Text = "/"
                    p3.chiffre6.Text = "/"
                    p3.resultat3.Text = "/"
                    p3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    p3.total.Text = "/"
                    p3.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    p3.m1.Text = CStr(nombrechiffre) + " x"

                    p3.m2.Text = CStr(nombrechiffre) + " x"

                    If trd3 = 1 Then
                        p3.m3.Text = CStr(nombrechiffre) + " x"
                        p3.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh3 = 1 Then
                        p3.m5.Text = CStr(nombrechiffre) + " x"

                        p3.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If

            End If ' ---------------------fin trg3=1

        End If

        ' If no mode snapped, the piece is parked on triangle29_1's position without an early
        ' exit; the counter step below then does nothing because every flag is 0.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_6.Top = triangle29_1.Top
            triangle29_6.Left = triangle29_1.Left
        End If

        ' The placement counter rises by one for each accepted snap and is shown in compteur.
        ' Rejected or unsnapped drops never reach this point with a flag set.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
