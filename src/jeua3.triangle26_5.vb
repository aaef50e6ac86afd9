' Handles the release of a draggable triangle piece on a form whose Panel1 holds pieces named
' triangle<n>_<k>. It tries to snap the piece next to a piece that is already placed (disabled),
' testing edge colours and reading edge numbers through the form's couleur_triangle and chiffrage
' helpers; these exchange data through shared fields such as couleur1, couleur, chiffre and
' chiffred/chiffreg/chiffreh. Three placements are tried in order: to the right of an anchor, to
' its left, then above it. After a snap, the new position's other neighbours are checked the same
' way. A successful placement opens a calculseul window with one to three number pairs and an
' operator chosen by operation, then advances the on-screen counter. A colour mismatch or an exact
' overlap with another placed odd-numbered piece sends the piece back to triangle26_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle26_5. This piece's fixed edge numbers are set
    ''' first, then up to three placement attempts run. Each attempt can leave early through Exit
    ''' Sub after sending the piece home. The counter update and the final home reset are therefore
    ''' reached only when no Exit Sub fired.
    ''' </summary>
    Private Sub triangle26_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_5.MouseUpEvent

        ' At most one of these windows is created per release, because the second attempt runs
        ' only when the first did not snap, and the third only when neither earlier attempt did.
        Dim nouvelle_fenetre1 As calculseul
        Dim nouvelle_fenetre2 As calculseul
        Dim nouvelle_fenetre3 As calculseul

        ' Right button hides triangle26_5 and shows triangle26_6 in front. The rest of the handler
        ' does not run after a right release.
        If e.button = 2 Then
            triangle26_5.Visible = False
            triangle26_6.Visible = True
            triangle26_6.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag. Any other button that is not the right one still
        ' falls through to the placement logic below, with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they must be reset here or the previous
        ' release would leak into this one. Per attempt (1 right of anchor, 2 left of anchor, 3
        ' above anchor), trg records a snap and trd a side neighbour; trh1 and trh2 record a piece
        ' below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's three edges. g is paired with a left piece's d number, d
        ' with a right piece's g number, and b with a lower piece's h number in the calculseul
        ' windows.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 8

        ' First attempt: look for a placed anchor among names triangle1_2 to triangle61_6 with an
        ' even suffix (2, 4, 6) so the piece can sit to its right. Names numbered outside 1..61 or
        ' with odd suffixes are never anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is walked in full for every candidate name, so one scan costs
                ' 183 names times the number of controls. Only controls placed directly in Panel1
                ' are ever found.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. The height test keeps only anchors
                        ' whose Top is more than one triangle1_1 height above socle1's Top; for
                        ' example, with socle1.Top 500 and a height of 50 an anchor needs Top
                        ' under 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix triangle, so
                            ' triangle12_4 gives coul12_4d. couleur1 has to be assigned before
                            ' couleur_triangle is called, because the test that follows reads
                            ' couleur.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the slot 30 to the
                            ' right of the anchor at the same Top. Example: an anchor at Left 100,
                            ' Top 200 with the piece released at Left 137, Top 195 gives
                            ' differences 7 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left + 30) <= 10 And triangle26_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have colour 3 or 4; colour 4 is
                                ' accepted on every edge this method tests. A mismatch sends the
                                ' piece to triangle26_2's spot and ends the handler without
                                ' counting.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffre is assigned before chiffrage for the same reason as
                                    ' couleur1 above. chiffred is read right after the call and
                                    ' kept in chiffre2d for row 1 of the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligning to the anchor's exact coordinates is what lets the
                                    ' neighbour checks below use exact equality instead of a
                                    ' tolerance.
                                    triangle26_5.Top = ctrl.Top
                                    triangle26_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state these
                                    ' scans use to recognise anchors. The scan keeps going, so if
                                    ' another anchor also falls within tolerance of the new
                                    ' position, the piece is re-snapped or sent home against it,
                                    ' and the later anchor in scan order decides.
                                    triangle26_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right neighbour: a placed even-numbered piece exactly 30 to the right at the same Top.
        ' Its g edge must be colour 1 or 4, and its number goes to chiffre3g for row 2, where it
        ' pairs with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If triangle26_5.Left + 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece is re-enabled as well as moved
                                        ' home, undoing the disable done when it snapped.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Piece below: a placed even-numbered piece whose Top is exactly 53 greater at the same
        ' Left. Its h edge must be colour 2 or 4, and its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                ' 53 is the vertical offset this handler uses throughout: Top + 53
                                ' here for the piece below, and Top - 53 when the third attempt
                                ' snaps above an anchor.
                                If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on odd-numbered pieces (suffixes 1, 3, 5). If a placed one sits at exactly
        ' the same Top and Left, the piece is re-enabled and sent home. triangle26_5 has suffix 5
        ' and may now be disabled, so its own name is excluded. This check runs whether or not the
        ' first attempt snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is what keeps the piece from matching itself once it
                            ' has been disabled by a snap.
                            If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                triangle26_5.Enabled = True
                                triangle26_5.Top = triangle26_2.Top
                                triangle26_5.Left = triangle26_2.Left
                                triangle26_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' First window, opened only when the piece snapped to the right of an anchor. Each row
        ' pairs a neighbour's number with the number on this piece's touching edge.
        If trg1 = 1 Then

            nouvelle_fenetre1 = New calculseul

            nouvelle_fenetre1.Show()

            ' operation picks the operator: 1 adds in the given order, 2 subtracts and 4 divides
            ' with the larger value (by >) first, and 3 multiplies in random order. For any other
            ' value no branch writes row 1.
            If operation = 1 Then
                nouvelle_fenetre1.chiffre1.Text = chiffre2d
                nouvelle_fenetre1.chiffre2.Text = chiffre1g
                nouvelle_fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ties fall to the Else branch, which puts chiffre1g first; with equal values the
                ' order makes no difference. Example: chiffre2d 3 and chiffre1g 5 shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre1.chiffre1.Text = chiffre2d
                    nouvelle_fenetre1.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre1.chiffre1.Text = chiffre1g
                    nouvelle_fenetre1.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd is in [0, 1), Int(2 * Rnd()
                ' + 1) gives 1 or 2 with even odds; for example, Rnd 0.7 gives Int(2.4) = 2, which
                ' puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nouvelle_fenetre1.chiffre1.Text = chiffre2d
                    nouvelle_fenetre1.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre1.chiffre1.Text = chiffre1g
                    nouvelle_fenetre1.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction. For example, chiffre2d 2
                ' and chiffre1g 5 shows 5 : 2.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre1.chiffre1.Text = chiffre2d
                    nouvelle_fenetre1.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre1.chiffre1.Text = chiffre1g
                    nouvelle_fenetre1.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour matched. It pairs chiffre3g with this
            ' piece's d number, under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouvelle_fenetre1.chiffre3.Text = chiffre3g
                    nouvelle_fenetre1.chiffre4.Text = chiffre1d
                    nouvelle_fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre1.chiffre3.Text = chiffre3g
                        nouvelle_fenetre1.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre1.chiffre3.Text = chiffre1d
                        nouvelle_fenetre1.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelle_fenetre1.chiffre3.Text = chiffre3g
                        nouvelle_fenetre1.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre1.chiffre3.Text = chiffre1d
                        nouvelle_fenetre1.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre1.chiffre3.Text = chiffre3g
                        nouvelle_fenetre1.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre1.chiffre3.Text = chiffre1d
                        nouvelle_fenetre1.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower piece's h number chiffre4h with this piece's b number
            ' chiffre1b, under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouvelle_fenetre1.chiffre5.Text = chiffre4h
                    nouvelle_fenetre1.chiffre6.Text = chiffre1b
                    nouvelle_fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre1.chiffre5.Text = chiffre4h
                        nouvelle_fenetre1.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre1.chiffre5.Text = chiffre1b
                        nouvelle_fenetre1.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelle_fenetre1.chiffre5.Text = chiffre4h
                        nouvelle_fenetre1.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre1.chiffre5.Text = chiffre1b
                        nouvelle_fenetre1.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre1.chiffre5.Text = chiffre4h
                        nouvelle_fenetre1.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre1.chiffre5.Text = chiffre1b
                        nouvelle_fenetre1.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre1.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows / in both operands and in its result. The result box
            ' is also disabled, so nothing can be entered there.
            If trd1 = 0 Then
                nouvelle_fenetre1.chiffre3.Text = "/"
                nouvelle_fenetre1.chiffre4.Text = "/"
                nouvelle_fenetre1.resultat2.Text = "/"
                nouvelle_fenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                nouvelle_fenetre1.chiffre5.Text = "/"
                nouvelle_fenetre1.chiffre6.Text = "/"
                nouvelle_fenetre1.resultat3.Text = "/"
                nouvelle_fenetre1.resultat3.Enabled = False
            End If

            ' total is disabled only when both optional rows are missing, which leaves a single
            ' calculation in the window.
            If trd1 = 0 And trh1 = 0 Then
                nouvelle_fenetre1.total.Text = "/"
                nouvelle_fenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets nombrechiffre followed by x as
            ' its prefix; with nombrechiffre 3 the label reads 3 x. Rows shown as / get no prefix.
            If chiffremultiple = 1 Then
                nouvelle_fenetre1.m1.Text = nombrechiffre & " x"
                nouvelle_fenetre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouvelle_fenetre1.m3.Text = nombrechiffre & " x"
                    nouvelle_fenetre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouvelle_fenetre1.m5.Text = nombrechiffre & " x"
                    nouvelle_fenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap. The piece is placed 30 to the
        ' left of an anchor, so the anchor's g edge (colour 1 or 4) meets this piece's d edge, and
        ' its number becomes chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The tolerance works as in the first attempt but around ctrl.Left
                                ' - 30. Example: an anchor at Left 100, Top 200 with the piece at
                                ' Left 64, Top 206 gives 64 - 70 = -6 and 6, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left - 30) <= 10 And triangle26_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_5.Top = ctrl.Top
                                        triangle26_5.Left = ctrl.Left - 30
                                        triangle26_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the left-of-anchor placement won.
                                        ' This handler sets it to 1 only here.
                                        gauche = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at the new position: a placed piece exactly 30 to the left at the
            ' same Top whose d edge is colour 3 or 4. Its number goes to chiffre3d and pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' Exact equality works here because the piece now shares the
                                    ' anchor's Top and sits exactly 30 from it.
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece-below check is the same as in the first attempt and writes chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap check as after the first attempt, repeated because this attempt
            ' may have moved the piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    triangle26_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second window. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 pairs the piece below with
            ' chiffre1b.
            If trg2 = 1 Then

                nouvelle_fenetre2 = New calculseul

                nouvelle_fenetre2.Show()

                If operation = 1 Then
                    ' Here chiffre1d is the partner of the anchor's g number, the mirror of the
                    ' first window, where chiffre1g faced the anchor's d number.
                    nouvelle_fenetre2.chiffre1.Text = chiffre2g
                    nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    nouvelle_fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre2.chiffre3.Text = chiffre3d
                        nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        nouvelle_fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre2.chiffre5.Text = chiffre4h
                        nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        nouvelle_fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = ":"
                    End If
                End If

                ' The / placeholders, disabled boxes and nombrechiffre prefixes follow the first
                ' window's rules, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    nouvelle_fenetre2.chiffre3.Text = "/"
                    nouvelle_fenetre2.chiffre4.Text = "/"
                    nouvelle_fenetre2.resultat2.Text = "/"
                    nouvelle_fenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    nouvelle_fenetre2.chiffre5.Text = "/"
                    nouvelle_fenetre2.chiffre6.Text = "/"
                    nouvelle_fenetre2.resultat3.Text = "/"
                    nouvelle_fenetre2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    nouvelle_fenetre2.total.Text = "/"
                    nouvelle_fenetre2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    nouvelle_fenetre2.m1.Text = nombrechiffre & " x"
                    nouvelle_fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouvelle_fenetre2.m3.Text = nombrechiffre & " x"
                        nouvelle_fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouvelle_fenetre2.m5.Text = nombrechiffre & " x"
                        nouvelle_fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

            ' Third attempt, tried only when neither side placement snapped. The piece goes
            ' directly above an anchor, 53 higher at the same Left, so the anchor's h edge (colour
            ' 2 or 4) meets this piece's b edge.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 2 To 6 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                    couleur_triangle()
                                    ' Top - ctrl.Top + 53 measures the distance from the slot
                                    ' above the anchor. Example: an anchor at Top 200, Left 100
                                    ' with the piece at Top 150, Left 95 gives 150 - 200 + 53 = 3
                                    ' and -5, so the piece snaps to Top 147, Left 100.
                                    If triangle26_5.Top - ctrl.Top + 53 <= 10 And triangle26_5.Top - ctrl.Top + 53 >= -10 And triangle26_5.Left - ctrl.Left <= 10 And triangle26_5.Left - ctrl.Left >= -10 Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre2h = chiffreh
                                            ' This reuses the 53 offset of the piece-below checks
                                            ' in reverse: afterwards triangle26_5.Top + 53 equals
                                            ' the anchor's Top.
                                            triangle26_5.Top = ctrl.Top - 53
                                            triangle26_5.Left = ctrl.Left
                                            triangle26_5.Enabled = False
                                            trg3 = 1

                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Left neighbour at the new position: a placed piece exactly 30 to the left whose
                ' d edge is colour 3 or 4. Its number is stored in chiffre3d and trd3 is set.
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                        couleur_triangle()
                                        If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle26_5.Top = triangle26_2.Top
                                                triangle26_5.Left = triangle26_2.Left
                                                triangle26_5.Enabled = True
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
                    For f = 1 To 61
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                        couleur_triangle()
                                        If triangle26_5.Left + 30 = ctrl3.Left And triangle26_5.Top = ctrl3.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                                chiffrage()
                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                triangle26_5.Top = triangle26_2.Top
                                                triangle26_5.Left = triangle26_2.Left
                                                triangle26_5.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Same exact-overlap check on odd-numbered pieces, run after the third attempt may
                ' have moved the piece.
                For h = 1 To 61
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                        triangle26_5.Enabled = True
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' Third window, opened when the piece snapped above an anchor. The operator rules
                ' are the same as in the other two windows.
                If trg3 = 1 Then

                    nouvelle_fenetre3 = New calculseul

                    nouvelle_fenetre3.Show()

                    If operation = 1 Then
                        ' Row 1 puts chiffre2h with chiffre1b, because the anchor lies below this
                        ' piece and its h edge faces this piece's b edge.
                        nouvelle_fenetre3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre3.chiffre2.Text = chiffre1b
                        nouvelle_fenetre3.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            nouvelle_fenetre3.chiffre1.Text = chiffre2h
                            nouvelle_fenetre3.chiffre2.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre1.Text = chiffre1b
                            nouvelle_fenetre3.chiffre2.Text = chiffre2h
                        End If
                        nouvelle_fenetre3.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouvelle_fenetre3.chiffre1.Text = chiffre2h
                            nouvelle_fenetre3.chiffre2.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre1.Text = chiffre1b
                            nouvelle_fenetre3.chiffre2.Text = chiffre2h
                        End If
                        nouvelle_fenetre3.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2h > chiffre1b Then
                            nouvelle_fenetre3.chiffre1.Text = chiffre2h
                            nouvelle_fenetre3.chiffre2.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre1.Text = chiffre1b
                            nouvelle_fenetre3.chiffre2.Text = chiffre2h
                        End If
                        nouvelle_fenetre3.signe1.Text = ":"
                    End If

                    If trd3 = 1 Then
                        If operation = 1 Then
                            ' Row 2 uses chiffre3d from this attempt's left-neighbour scan, paired
                            ' with chiffre1g.
                            nouvelle_fenetre3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre3.chiffre4.Text = chiffre1g
                            nouvelle_fenetre3.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                nouvelle_fenetre3.chiffre3.Text = chiffre3d
                                nouvelle_fenetre3.chiffre4.Text = chiffre1g
                            Else
                                nouvelle_fenetre3.chiffre3.Text = chiffre1g
                                nouvelle_fenetre3.chiffre4.Text = chiffre3d
                            End If
                            nouvelle_fenetre3.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                nouvelle_fenetre3.chiffre3.Text = chiffre3d
                                nouvelle_fenetre3.chiffre4.Text = chiffre1g
                            Else
                                nouvelle_fenetre3.chiffre3.Text = chiffre1g
                                nouvelle_fenetre3.chiffre4.Text = chiffre3d
                            End If
                            nouvelle_fenetre3.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                nouvelle_fenetre3.chiffre3.Text = chiffre3d
                                nouvelle_fenetre3.chiffre4.Text = chiffre1g
                            Else
                                nouvelle_fenetre3.chiffre3.Text = chiffre1g
                                nouvelle_fenetre3.chiffre4.Text = chiffre3d
                            End If
                            nouvelle_fenetre3.signe2.Text = ":"
                        End If
                    End If

                    If trh3 = 1 Then
                        If operation = 1 Then
                            nouvelle_fenetre3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre3.chiffre6.Text = chiffre1b
                            nouvelle_fenetre3.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                nouvelle_fenetre3.chiffre5.Text = chiffre4h
                                nouvelle_fenetre3.chiffre6.Text = chiffre1b
                            Else
                                nouvelle_fenetre3.chiffre5.Text = chiffre1b
                                nouvelle_fenetre3.chiffre6.Text = chiffre4h
                            End If
                            nouvelle_fenetre3.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                nouvelle_fenetre3.chiffre5.Text = chiffre4h
                                nouvelle_fenetre3.chiffre6.Text = chiffre1b
                            Else
                                nouvelle_fenetre3.chiffre5.Text = chiffre1b
                                nouvelle_fenetre3.chiffre6.Text = chiffre4h
                            End If
                            nouvelle_fenetre3.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4h > chiffre1b Then
                                nouvelle_fenetre3.chiffre5.Text = chiffre4h
                                nouvelle_fenetre3.chiffre6.Text = chiffre1b
                            Else
                                nouvelle_fenetre3.chiffre5.Text = chiffre1b
                                nouvelle_fenetre3.chiffre6.Text = chiffre4h
                            End If
                            nouvelle_fenetre3.signe3.Text = ":"
                        End If
                    End If

                    ' The / placeholders and disabled boxes here are keyed on trd3 and trh3, as in
                    ' the other windows.
                    If trd3 = 0 Then
                        nouvelle_fenetre3.chiffre3.Text = "/"
                        nouvelle_fenetre3.chiffre4.Text = "/"
                        nouvelle_fenetre3.resultat2.Text = "/"
                        nouvelle_fenetre3.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then
                        nouvelle_fenetre3.chiffre5.Text = "/"
                        nouvelle_fenetre3.chiffre6.Text = "/"
                        nouvelle_fenetre3.resultat3.Text = "/"
                        nouvelle_fenetre3.resultat3.Enabled = False
                    End If

                    If trd3 = 0 And trh3 = 0 Then
                        nouvelle_fenetre3.total.Text = "/"
                        nouvelle_fenetre3.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then
                        nouvelle_fenetre3.m1.Text = nombrechiffre & " x"
                        nouvelle_fenetre3.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            nouvelle_fenetre3.m3.Text = nombrechiffre & " x"
                            nouvelle_fenetre3.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            nouvelle_fenetre3.m5.Text = nombrechiffre & " x"
                            nouvelle_fenetre3.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
        End If

        ' The counter advances once per release that snapped, whichever attempt succeeded.
        ' Releases that ended through Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is assigned to compteur.Text directly, relying on VB's implicit
            ' conversion to a string.
            compteur.Text = compteurtriangle
        End If


        ' A release that snapped nowhere sends the piece to triangle26_2's position. Enabled is
        ' not touched, since no attempt disabled the piece in this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_5.Top = triangle26_2.Top
            triangle26_5.Left = triangle26_2.Left
        End If

    End Sub


End Class
