' Handles the release of the draggable piece triangle37_4 on Panel1. A right click swaps it for
' triangle37_5. Any other release tries to snap it beside a piece that is already placed (Enabled
' False, the state this handler gives a piece it snaps), then builds arithmetic exercises from the
' edge values that touch. Three placements are tried in order (right of a piece, left of one,
' below one), and each later one runs only if the earlier ones did not snap. Each placement checks
' edge colours through couleur_triangle, reads values through chiffrage, looks for more
' neighbours, rejects overlaps and opens a calculseul form filled according to operation. The
' flags, loop counters and chiffre values are class fields shared with those helpers, so couleur1
' or chiffre must be set before each call.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle37_4. A path that ends in Exit Sub opens no
    ''' calculseul form and leaves compteurtriangle unchanged. Only a drop that snaps and passes the
    ''' overlap guard reaches the counter at the end.
    ''' </summary>
    Private Sub triangle37_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_4.MouseUpEvent
        ' Right button (value 2) only swaps the visible piece: triangle37_5 takes this piece's
        ' place and is raised above the other controls. No flag reset, snapping or counting
        ' happens on this path.
        If (e.button = 2) Then 'if clique 
            triangle37_4.Visible = False
            triangle37_5.Visible = True
            triangle37_5.BringToFront()
            Exit Sub
        End If
        ' Left button (value 1) ends the drag by clearing _mouseDown. For any other button value
        ' the flag keeps its state, but the snapping logic below still runs.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine flags are class fields, so they are cleared on each release to drop the
        ' previous result. In each trgN, trdN and trhN set, trgN marks the anchor piece that
        ' attempt N snapped to; trdN and trhN mark the second and third neighbours found after the
        ' snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece. As the pairings below show, chiffre1g meets a neighbour
        ' on its left, chiffre1d meets a neighbour on its right, and chiffre1h meets a neighbour
        ' above it.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 1
        ' First attempt: snap the piece to the right of a placed piece. a runs from 1 to 61 and b
        ' takes 1, 3 and 5, so 183 candidate names are built, and only names with odd suffixes can
        ' serve as anchors here.
        a = 1
        Do
            b = 1
            Do
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                ' Controls are matched by name with a full pass over Panel1 for each candidate
                ' name. A built name that no control carries simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled False) can be anchors, and only while the
                        ' dropped piece is high enough: its Top must be less than socle1.Top minus
                        ' the height of triangle1_1.
                        If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter "triangle" prefix and
                            ' keeps the rest, so triangle12_3 becomes coul12_3d. The d suffix
                            ' selects the anchor's right edge. couleur1 must be set before
                            ' couleur_triangle is called, because couleur is tested right after
                            ' the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap zone: the target spot is 30 pixels right of the anchor at the
                            ' same Top, with ±10 pixels of tolerance on each axis. Example: with
                            ' the anchor at Left 100, Top 200, a drop at Left 138, Top 195 gives
                            ' 138 - 130 = 8 and 195 - 200 = -5. Both are inside, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left + 30) <= 10 And triangle37_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts this piece only with colour 3 or 4.
                                ' Any other colour sends the piece back to triangle37_1's Top and
                                ' Left, the reset position used throughout this handler, and ends
                                ' the handler without counting.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same coulX_Yd key through chiffre, and
                                    ' its result is read from chiffred. Setting chiffre first is
                                    ' required, or chiffrage would see the previous key.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly to the grid spot so that the
                                    ' later neighbour and overlap passes can test with exact
                                    ' equality instead of tolerances. Disabling the piece marks it
                                    ' as placed for any later drops.
                                    triangle37_4.Top = ctrl.Top
                                    triangle37_4.Left = ctrl.Left + 30
                                    triangle37_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' b steps 1, 3, 5. Loop Until b > 5 stops after 5, and a likewise stops after 61.
                b = b + 2
            Loop Until b > 5
            a = a + 1
        Loop Until a > 61
        If trg1 = 1 Then 'si triangle 2 a été chiffré
            ' Second neighbour for the first attempt: a placed piece exactly 30 pixels to the
            ' right at the same Top. Its g edge must have colour 1 or 4, and its value goes to
            ' chiffre3g. Any other colour undoes the snap, re-enables the piece and exits.
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because the piece was just
                                ' aligned to the grid. Pieces at other positions are skipped
                                ' without any colour effect.
                                If triangle37_4.Left + 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 5
                c = c + 1
            Loop Until c > 61
        End If
        ' Third neighbour for the first attempt: a placed piece exactly 53 pixels above (Top - 53)
        ' with the same Left. Its b edge must have colour 2 or 4, and its value goes to chiffre4b.
        ' A mismatch undoes the snap exactly as the previous pass does.
        If trg1 = 1 Then
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical grid step is 53 pixels and the horizontal step is
                                ' 30, the same offsets used when snapping.
                                If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 5
                f = f + 1
            Loop Until f > 61
        End If
        ' Overlap guard, which runs whether or not the piece snapped. If a placed piece other than
        ' triangle37_4 sits at exactly the same Top and Left, this piece is re-enabled, returned
        ' to triangle37_1's position, and the handler exits with no form and no count, even though
        ' trg1 may already be 1.
        h = 1
        Do
            ' i starts at 2 and steps by 2, so the guard checks only names ending in _2, _4 or _6.
            ' triangle37_4 has such a suffix and is excluded by name so that it cannot match
            ' itself.
            i = 2
            Do
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                triangle37_4.Enabled = True
                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                triangle37_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop Until i > 6
            h = h + 1
        Loop Until h > 61
        ' After a successful first attempt, a new calculseul form is shown and filled. Row 1 pairs
        ' the anchor value chiffre2d with chiffre1g, row 2 pairs the right neighbour's chiffre3g
        ' with chiffre1d, and row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
        ' operation selects the sign; for a value other than 1 to 4, no branch writes that row's
        ' operands or sign.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' Addition keeps a fixed order, with the neighbour's value first and this piece's own
            ' value second.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts first whichever operand the > comparison ranks higher. On a
                ' tie, this piece's own value comes first. Example: chiffre2d 3 and chiffre1g 4
                ' give 4 - 3.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Multiplication order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2. A 1 puts the neighbour's value first and a 2 puts this piece's
                ' value first. Randomize reseeds the generator before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule and the same tie behaviour as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' Row 2 is written only when a second neighbour was found, applying the same four
            ' operation rules to chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise needs the upper neighbour, and pairs chiffre4b with chiffre1h under
            ' the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If

                    calc.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is blanked with "/" and its result box is disabled, so only
            ' the active rows can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only row 1 is active, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". m1 and m2 belong to row 1, m3 and m4 to row 2, and m5 and m6 to
            ' row 3, gated by the same trd and trh flags as the rows.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first did not snap: place the piece 30 pixels to the
        ' left of a placed piece at the same Top. The anchor's g edge must have colour 1 or 4, and
        ' the anchor's value goes to chiffre2g.
        If (trg1 = 0) Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 pixel tolerance applies, now around ctrl.Left - 30.
                                ' Example: with the anchor at Left 200, a drop at Left 165 gives
                                ' 165 - 170 = -5, which is inside, so the piece snaps to Left 170.
                                If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left - 30) <= 10 And triangle37_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_4.Top = ctrl.Top
                                        triangle37_4.Left = ctrl.Left - 30
                                        triangle37_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-hand path, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            If trg2 = 1 Then 'si triangle 2 a été chiffré
                ' In this attempt the anchor is on the right, so the second neighbour is looked
                ' for on the far side, 30 pixels to the left. Its d edge must have colour 3 or 4,
                ' and its value goes to chiffre3d, which row 2 pairs with chiffre1g.
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If
            ' The upper-neighbour check matches the one in the first attempt: Top - 53 with the
            ' same Left, colour 2 or 4, value into chiffre4b, and trh2 set.
            If (trg2 = 1) Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' The overlap guard repeats for the new position with the same even-suffix scan and
            ' the same early exit.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' The form is filled as in the first attempt, but row 1 pairs chiffre2g with chiffre1d
            ' because the anchor touches this piece's right edge. Row 2 pairs the left neighbour's
            ' chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the larger value first. On a tie, this
                    ' piece's chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = ":"
                End If
                ' Row 2 appears only when the left neighbour was found (trd2). Otherwise the "/"
                ' blanking below disables it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row 3 reuses chiffre4b and chiffre1h, as in the first attempt, because the upper
                ' neighbour touches this piece's top edge in both attempts.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If

                        calc.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Third attempt, run only when neither side snap worked: place the piece directly below a
        ' placed piece, 53 pixels lower at the same Left. The anchor's b edge must have colour 2
        ' or 4, and its value goes to chiffre2b.
        If (trg1 = 0 And trg2 = 0) Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is ±10 around ctrl.Top + 53 vertically and
                                ' ctrl.Left horizontally. Example: with the anchor at Top 100, a
                                ' drop at Top 160 gives 160 - 100 - 53 = 7, which is inside, so
                                ' the piece snaps to Top 153.
                                If triangle37_4.Top - ctrl.Top - 53 <= 10 And triangle37_4.Top - ctrl.Top - 53 >= -10 And triangle37_4.Left - ctrl.Left <= 10 And triangle37_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle37_4.Top = ctrl.Top + 53
                                        triangle37_4.Left = ctrl.Left
                                        triangle37_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            If trg3 = 1 Then 'si triangle 2 a été chiffré
                ' Neighbour on the left, 30 pixels away at the same Top: its d edge must have
                ' colour 3 or 4, its value goes to chiffre3d, and trd3 is set.
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If
            If (trg3 = 1) Then
                ' Neighbour on the right, 30 pixels away: its g edge must have colour 1 or 4, and
                ' its value goes to chiffre4g. Unlike the other attempts, it sets trh3, so row 3
                ' here holds the right neighbour and not one above.
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_4.Left + 30 = ctrl3.Left And triangle37_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' The same overlap guard runs for the below-placement position before any form is
            ' opened.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' Row 1 pairs the anchor's chiffre2b with this piece's top value chiffre1h. Row 2
            ' pairs the left neighbour's chiffre3d with chiffre1g, and row 3 pairs the right
            ' neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row 3 applies the four operation rules to chiffre4g and chiffre1d. For
                ' subtraction and division on a tie, chiffre1d comes first.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If

                        calc.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked and disabled just as in the other two
                ' attempts, and the total is disabled when only row 1 remains.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece returns to triangle37_1's position. Enabled is not
        ' changed here, so the piece can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_4.Top = triangle37_1.Top
            triangle37_4.Left = triangle37_1.Left
        End If
        ' A successful snap increments compteurtriangle and shows it in compteur. Paths that exit
        ' early never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
