' Handles the release of one piece on a triangle puzzle board held in Panel1. It snaps the piece
' against pieces already placed and opens an arithmetic form for each pair of touching edges. On
' release it tries three placements in a fixed order: to the right of an anchor piece, to its
' left, then below it. It stops at the first placement that attaches. Placed pieces are recognised
' as disabled controls named "triangle" plus an index pair, and neighbour edge values are fetched
' through the shared couleur1, couleur and chiffre fields with couleur_triangle and chiffrage. A
' rejected drop sends the piece back to the position of triangle39_1; an accepted one fills a new
' calculseul form and increments the placement counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The three placement attempts are mutually exclusive: the second runs only when the first
    ''' attached nothing (trg1 = 0), and the third only when neither did. So at most one calculseul
    ''' form opens per release. Any edge mismatch or overlap leaves through Exit Sub before the
    ''' counter at the end is touched.
    ''' </summary>
    Private Sub triangle39_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_2.MouseUpEvent
        ' A right-button release does not place the piece. It swaps this piece for triangle39_3 at
        ' its current stacking level and skips all snapping, so triangle39_3 appears as another
        ' state of the same piece.
        If e.button = 2 Then
            triangle39_2.Visible = False
            triangle39_3.Visible = True
            triangle39_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Other buttons besides 2 still fall through to
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields and must be reset on every release, or a value from an
        ' earlier drop would fill rows of the new form. The digit 1, 2 or 3 names the attempt. trg
        ' marks the anchor match, trd the second neighbour and trh the third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge values of this piece. chiffre1g is compared with neighbours
        ' reached through a "d" key, chiffre1d with neighbours reached through a "g" key, and
        ' chiffre1h with a neighbour 53 pixels above reached through a "b" key.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 6

        ' This is attempt 1, which places the piece to the right of an anchor. Only odd second
        ' indices (1, 3, 5) are scanned here, giving 61 × 3 = 183 candidate names, and each name
        ' walks the whole Panel1.Controls collection.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. Anchors are only considered
                        ' while this piece sits above a line one piece-height over socle1: with
                        ' socle1.Top = 500 and triangle1_1.Height = 53, the piece's Top must be
                        ' under 447.
                        If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after the 8-letter "triangle"
                            ' prefix (up to 12 characters). For example, "triangle12_3" becomes
                            ' "12_3", giving the key "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the acceptance test below
                            ' depends on the value couleur holds once couleur_triangle has run for
                            ' the key just built.
                            Call couleur_triangle()
                            ' The piece's target is 30 pixels right of the anchor, with a ±10
                            ' pixel tolerance on both axes. With the anchor at Left 100 and Top
                            ' 200, a piece at Left 125 and Top 205 gives differences of −5 and 5,
                            ' so it matches and is snapped to (130, 200).
                            If (triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left + 30) <= 10 And triangle39_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Value 4 is accepted by every edge test in this handler, while 2,
                                ' 3 and 1 are each accepted only for the "d", "g" and "b" keys
                                ' respectively.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is fed the same key just used for the colour
                                    ' lookup. The handler reads chiffred back afterwards as the
                                    ' anchor's edge number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, because the neighbour and
                                    ' overlap checks below compare positions with strict equality
                                    ' and no tolerance.
                                    triangle39_2.Top = ctrl.Top
                                    triangle39_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, both for the scans
                                    ' later in this handler and for the overlap check's name
                                    ' exclusion.
                                    triangle39_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour rejects the drop outright. The piece was not
                                    ' disabled yet on this path, so only its position is restored,
                                    ' and exiting skips the counter.
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Second neighbour for attempt 1: a placed piece exactly 30 pixels to the right of the
        ' snapped position, on the same Top, looked up through its "g" key.
        If trg1 = 1 Then '------------------------------------------------------------------
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle39_2.Left + 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top) Then
                                    ' The rejection below re-enables the piece because it was
                                    ' disabled when snapped to the anchor. Without that it would
                                    ' stay marked as placed at its original spot.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If '----------------------------------------------------------------

        ' Third neighbour for attempt 1: a placed piece at the same Left whose Top is exactly 53
        ' pixels smaller. For example, a piece snapped to Top 253 looks for a neighbour at Top
        ' 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left) Then
                                    ' Only couleur 1 or 4 fits this edge. On a mismatch the whole
                                    ' drop is undone even though the anchor edge had already
                                    ' matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        '------------------------------------'
        For h = 1 To 61
            ' Overlap check: even-indexed names (2, 4, 6) are scanned for a placed piece sitting
            ' exactly on the snapped position. This runs whether or not attempt 1 attached.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle39_2 itself has an even index and was just disabled, so it
                            ' must be excluded by name or it would always collide with itself.
                            If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                triangle39_2.Enabled = True
                                triangle39_2.Top = triangle39_1.Top
                                triangle39_2.Left = triangle39_1.Left
                                triangle39_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '------------------------------'

        If trg1 = 1 Then
            ' A new calculseul form is created for every accepted drop. It is shown first and then
            ' filled, and the form's fields are set directly from here.
            Dim calcul2 As New calculseul
            calcul2.Show()

            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Row 1 always pairs the anchor's number with this piece's chiffre1g.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger operand is put first so the difference is never negative. For
                ' example, anchor 2 against chiffre1g 3 shows "3 - 2", while anchor 5 shows "5 -
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. This flips the
                ' operand order at random, which is harmless for a product.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. For example, 6 against 3 shows "6 :
                ' 3", not "3 : 6".
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"
            End If


            ' Row 2 is filled only if the second neighbour matched, pairing chiffre3g with this
            ' piece's chiffre1d under the same four operation rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"
                End If


            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, filled only when that
            ' neighbour matched.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4b
                    calcul2.chiffre6.Text = chiffre1h
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b
                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b
                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b
                    End If
                    calcul2.signe3.Text = ":"
                End If

            End If

            ' Missing neighbours get "/" placeholders and their result boxes are disabled, so only
            ' matched rows can be answered.
            If trd1 = 0 Then '----------------------
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' extra row it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre as
            ' a prefix. Rows 2 and 3 only get it when their neighbour matched.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If ' --------------------------------------------

        ' Attempt 2 places the piece to the left of an anchor. It runs only when attempt 1 found
        ' no anchor, reusing the same scan and the same height gate.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target is now 30 pixels left of the anchor, with the same
                                ' ±10 tolerance. With the anchor at Left 100, a piece at Left 65
                                ' gives 65 − 70 = −5 and snaps to Left 70.
                                If (triangle39_2.Top - ctrl.Top <= 10 And triangle39_2.Top - ctrl.Top >= -10 And triangle39_2.Left - (ctrl.Left - 30) <= 10 And triangle39_2.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor is looked up through its "g" key here, so it must
                                    ' be 3 or 4, and its number is later paired with this piece's
                                    ' chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_2.Top = ctrl.Top
                                        triangle39_2.Left = ctrl.Left - 30
                                        triangle39_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        ' The piece was never disabled on this path, so only its
                                        ' position is restored before leaving.
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Second neighbour for attempt 2: a placed piece exactly 30 pixels to the left of the
            ' snapped position, read through its "d" key and later paired with chiffre1g.
            If trg2 = 1 Then  '----------  trg2 = 1
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            ' The piece was disabled when snapped to the anchor,
                                            ' so it is re-enabled before being sent back.
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If  ' ---------- trg2 = 1

            ' The upper-neighbour check is the same as in attempt 1, filling chiffre4b and trh2
            ' instead.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle39_2.Top - 53 = ctrl3.Top And triangle39_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check again runs regardless of whether attempt 2 attached. When nothing
            ' attached, the piece's position matches no placed piece unless it was dropped exactly
            ' on one.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 2's form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and
            ' chiffre4b with chiffre1h, following the same operand-order rules as attempt 1.
            If trg2 = 1 Then
                Dim calcul1 As New calculseul
                calcul1.Show()

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If


                ' Row 2 here pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If

                End If

                ' Row 3 here pairs the upper neighbour's chiffre4b with chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = ":"
                    End If

                End If

                ' The same placeholder rules apply: unmatched rows show "/" and lose their result
                ' box, and the total is disabled only when both are missing.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule as attempt 1, and is only applied to
                ' rows that were filled.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '---------------
        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 places the piece directly below an anchor. It runs only when neither side
            ' placement attached, and looks the anchor up through its "b" key.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle39_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The target is 53 pixels below the anchor at the same Left, with
                                ' ±10 tolerance. With the anchor at Top 200, a piece at Top 258
                                ' gives 258 − 200 − 53 = 5 and snaps to Top 253.
                                If (triangle39_2.Top - ctrl.Top - 53 <= 10 And triangle39_2.Top - ctrl.Top - 53 >= -10 And triangle39_2.Left - ctrl.Left <= 10 And triangle39_2.Left - ctrl.Left >= -10) Then
                                    ' The anchor's "b" edge must be 1 or 4, and its number is
                                    ' later paired with chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_2.Top = ctrl.Top + 53
                                        triangle39_2.Left = ctrl.Left
                                        triangle39_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Second neighbour for attempt 3: a placed piece exactly 30 pixels to the left, read
            ' through its "d" key. This writes the same chiffre3d field as attempt 2.
            If trg3 = 1 Then  '---------------- trg3 = 1
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle39_2.Left - 30 = ctrl2.Left And triangle39_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If  ' ------------------------ trg3 = 1


            ' Third neighbour for attempt 3 is a piece 30 pixels to the right, not one above. It
            ' is read through its "g" key into chiffre4g and later paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle39_2.Left + 30 = ctrl3.Left And triangle39_2.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            ' The piece was disabled at the anchor snap, so it is
                                            ' re-enabled before its position is restored.
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the position set by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle39_2.Top = ctrl4.Top And triangle39_2.Left = ctrl4.Left And ctrl4.Name <> "triangle39_2" Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-------------------------------
            If trg3 = 1 Then
                ' Attempt 3's form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and
                ' chiffre4g with chiffre1d.
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If

                End If

                ' Row 3 here uses the right-hand neighbour's chiffre4g against chiffre1d, unlike
                ' the upper-neighbour row of the other attempts.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If

                End If

                ' The placeholder rules are the same as in the other two attempts.
                If trd3 = 0 Then '----------------------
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

                ' The multiplier prefix is the same as in the other two attempts.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing attached, so the piece goes back to triangle39_1's position. It is still enabled
        ' here, because it is only disabled on an anchor match.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_2.Top = triangle39_1.Top
            triangle39_2.Left = triangle39_1.Left
        End If
        ' The counter grows by one for each accepted drop, since at most one attempt can attach.
        ' The label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
