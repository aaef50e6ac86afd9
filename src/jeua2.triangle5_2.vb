' Snaps the dragged piece triangle5_2 beside an already placed piece, or sends it back to
' triangle5_1's position, and after a successful placement opens a calculseul form with one number
' pair for each edge that touches. Three attachments are tried in a fixed order: 30 px to the
' right of a placed piece, then 30 px to its left, then 53 px below it. Once one of them snaps,
' the other two neighbouring slots are checked with exact coordinates. Placed pieces are
' recognised by Enabled = False and are found by rebuilding their names and scanning
' Panel1.Controls. Edge values flow through shared fields: couleur1 and chiffre go in before
' couleur_triangle and chiffrage are called, and couleur and chiffred, chiffreg or chiffreb are
' read back afterwards.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All bookkeeping lives in form-level fields, so each release starts by clearing them. Every
    ''' Exit Sub in this handler is reached before any calculseul form is created and before
    ''' compteurtriangle changes, so a rejected drop leaves no trace except the piece's position.
    ''' </summary>
    Private Sub triangle5_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_2.MouseUpEvent
        ' Button 2 is the right button. The hidden triangle5_2 is not run through the placement
        ' checks below at its current position.
        If e.button = 2 Then
            triangle5_2.Visible = False
            ' triangle5_3 takes the on-screen place of the hidden piece, and BringToFront draws it
            ' above any overlapping controls on the panel.
            triangle5_3.Visible = True
            triangle5_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not the right button
        ' still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each attachment path owns one group of flags. Group 1 is for the right-side snap, group
        ' 2 for the left-side snap and group 3 for the snap below. The trg flag marks the snap
        ' itself, and the trd and trh flags mark the two extra edges that matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers. Each one is paired later with the touching edge of a
        ' neighbour: chiffre1g meets a neighbour's "d" edge, chiffre1d meets a "g" edge, and
        ' chiffre1h meets a "b" edge.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1h = 8
        ' Anchors are rebuilt by name, from triangle1_1 to triangle61_5 with odd second numbers
        ' only (1, 3, 5), which gives 183 names. Each name costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as placed only while it is disabled. No snap is allowed
                        ' unless the piece's Top is above socle1.Top minus one triangle1_1 height;
                        ' for example, with socle1.Top 500 and a height of 50, the Top must be
                        ' under 450.
                        If ctrl.Enabled = False And triangle5_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" yields "12_3" and couleur1 becomes "coul12_3d". The
                            ' length 12 only caps the tail. couleur is read right after
                            ' couleur_triangle, which works from this name, and the lookup runs
                            ' for every placed piece before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The slot sits 30 px right of the anchor, with an inclusive tolerance
                            ' of ±10 px on both axes. For an anchor at Top 100 and Left 200 the
                            ' slot is (100, 230). A drop at (105, 236) is off by 5 and 6 and
                            ' snaps; a drop at Left 241 is 11 off and is ignored.
                            If triangle5_2.Top - ctrl.Top <= 10 And triangle5_2.Top - ctrl.Top >= -10 And triangle5_2.Left - (ctrl.Left + 30) <= 10 And triangle5_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" edge is accepted for couleur 1 or 4. Any other
                                ' value rejects the drop at once, even if a later anchor in the
                                ' scan would have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name stored in chiffre, and
                                    ' chiffred is taken afterwards as that edge's number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour and
                                    ' occupancy checks below compare positions with = instead of a
                                    ' tolerance.
                                    triangle5_2.Top = ctrl.Top
                                    triangle5_2.Left = ctrl.Left + 30
                                    ' Disabling triangle5_2 gives it the same placed marker that
                                    ' this scan looks for on other pieces.
                                    triangle5_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle5_1's coordinates serve as the piece's home for
                                    ' every rejection in this handler.
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece fixed right of its anchor, the next scan looks for a placed piece exactly
        ' 30 px further right at the same Top. Its "g" edge must carry couleur 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The same name-to-colour lookup as in the first scan, here with
                                ' the "g" suffix.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle5_2.Left + 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the right-hand neighbour's number for
                                        ' the form's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece goes home and is
                                        ' re-enabled, because it was disabled when it snapped.
                                        ' trg1 stays 1, but Exit Sub skips both the form and the
                                        ' counter.
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The piece above is the one exactly 53 px higher at the same Left. This is the same 53 px
        ' offset the third path uses for a snap below. Its "b" edge must carry couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle5_2.Top - 53 = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is written by both this path and the left-snap
                                        ' path, and each reads it only within its own run.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check. Pieces with even second numbers (2, 4, 6) are never used as anchors,
        ' but a disabled one sitting at exactly this position sends the drop back. triangle5_2
        ' itself fits this name pattern and is disabled after snapping, which is why its own name
        ' is excluded.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                ' This check runs even when trg1 is 0. The piece then stands at its raw drop
                ' point, and only an exact match on both coordinates triggers the rollback.
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                ' Re-enabling matters when a snap already happened in this call.
                                ' Otherwise it leaves the piece as it was.
                                triangle5_2.Enabled = True
                                triangle5_2.Top = triangle5_1.Top
                                triangle5_2.Left = triangle5_1.Left
                                triangle5_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is created only after every rejection check has passed. Each row pairs a
        ' neighbour's edge number with this piece's own number, and operation chooses the sign.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' For operation 1, addition, the neighbour's number is written first.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first so the shown difference is never
                ' negative. For example, chiffre2d 3 against chiffre1g 7 shows "7 - 3". On a tie
                ' the Else order applies, which shows the same digits.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds.
                ' That value only decides which factor is written first. Randomize with no
                ' argument reseeds from the system timer.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first comparison as subtraction, so 2 and 6 appear
                ' as "6 : 2". Only the order is decided here.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. Otherwise it is
            ' blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row comes from the piece above, pairing its "b" number with this piece's
            ' chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no matching neighbour shows "/" in its operands and answer, and its
            ' answer box is disabled so that only rows with a real pair stay editable.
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
            ' The total box is disabled only when both extra rows are empty, that is, when the
            ' form holds a single pair.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre & " x".
            ' m1 and m2 are always labelled; the later rows are labelled only when their neighbour
            ' matched.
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
        ' The second path runs only if the right-side snap failed. Its slot is 30 px left of a
        ' placed anchor, and the anchor's "g" edge must carry couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is the same ±10 px. An anchor at (100, 200) gives
                                ' the slot (100, 170), so a drop at (92, 178) snaps because both
                                ' differences are -8.
                                If triangle5_2.Top - ctrl.Top <= 10 And triangle5_2.Top - ctrl.Top >= -10 And triangle5_2.Left - (ctrl.Left - 30) <= 10 And triangle5_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_2.Top = ctrl.Top
                                        triangle5_2.Left = ctrl.Left - 30
                                        triangle5_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, the far neighbour is exactly 30 px further left at the same Top.
            ' Its "d" edge must carry couleur 1 or 4 and supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_2.Left - 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The above-neighbour check is the same as in the first path and fills trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle5_2.Top - 53 = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Because this check sits inside the trg1 = 0 block, it also runs when no snap
            ' happened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for a left snap pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h. It uses the same ordering rules per operation as the
            ' first form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre2g 2 and chiffre1d 6 the Else branch writes "6 -
                    ' 2".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' The second row here uses the far-left neighbour's "d" number against this
                ' piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match the first form but depend on the trd2 and trh2 flags.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third path runs only if both side snaps failed. Its slot is 53 px below a placed
        ' anchor at the same Left, and the anchor's "b" edge must carry couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For an anchor at (100, 200) the slot is (153, 200). A drop at
                                ' (160, 195) gives 160 - 100 - 53 = 7 and a Left difference of -5,
                                ' so it snaps to (153, 200).
                                If triangle5_2.Top - ctrl.Top - 53 <= 10 And triangle5_2.Top - ctrl.Top - 53 >= -10 And triangle5_2.Left - ctrl.Left <= 10 And triangle5_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_2.Top = ctrl.Top + 53
                                        triangle5_2.Left = ctrl.Left
                                        triangle5_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, the two side neighbours are checked at exact coordinates. The
            ' one at Left - 30 needs a "d" edge with couleur 1 or 4; this path has no check for a
            ' piece above.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_2.Left - 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour at Left + 30 needs a "g" edge with couleur 3 or 4, and its number goes
            ' into chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle5_2.Left + 30 = ctrl3.Left And triangle5_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy rollback, now against the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for a snap below pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' The third row here comes from the right-hand neighbour, not from a piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The labelling is the same as in the other forms, keyed to trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no path snapped, the piece was never disabled during this call, so only its position
        ' needs resetting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_2.Top = triangle5_1.Top
            triangle5_2.Left = triangle5_1.Left
        End If
        ' The three paths exclude one another because each later path requires the earlier trg
        ' flags to be 0. The counter therefore grows by exactly one per accepted drop, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
