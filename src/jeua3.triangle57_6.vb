' Handles the release of the triangle57_6 picture control on Panel1. It tries to dock the control
' against an already placed control, which is a disabled control named triangle<n>_<odd>. It then
' checks the couleur values of that anchor and of any exactly adjacent controls, and opens a
' calculseul window filled with number pairs. Three dock positions are tried in order: 30 pixels
' right of an anchor, 30 pixels left of one, then 53 pixels below one, and each later try runs
' only when the earlier ones docked nothing. Each accepted side copies a chiffre value into a
' shared field and raises a tr flag, and those flags decide which rows of the window are filled
' and which are blanked with "/". A rejected couleur sends the control back to the spot of
' triangle57_1 and ends the handler early, while a completed dock raises compteurtriangle.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The position of triangle57_1 serves as the home spot every rejection returns to. All tr
    ''' flags, chiffre fields, couleur1, couleur and chiffre are shared form-level state, so
    ''' couleur_triangle and chiffrage are read only through the fields they leave behind right
    ''' after each call.
    ''' </summary>
    Private Sub triangle57_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_6.MouseUpEvent
        ' The right button swaps this piece for triangle57_1 and brings it to the front. The snap
        ' logic below does not run for this piece.
        If e.button = 2 Then
            triangle57_6.Visible = False
            triangle57_1.Visible = True
            triangle57_1.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown; any other value except 2 still runs the whole
        ' docking logic below without touching that field.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are shared fields and must be zeroed on every release, because the later If
        ' tests and the window rows read them; a value left from an earlier drop would fill rows
        ' for neighbours that are not there now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers of this piece, one per side. Each is paired with the number read from a
        ' neighbour's matching side when the calculseul rows are filled: 1 with the piece on the
        ' left, 3 with the one on the right, 6 with the one above or below.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1h = 6
        ' First try: the outer loops build every name triangle1_1 through triangle61_5 with an odd
        ' suffix (183 names), and each name is compared against every control on Panel1, so only
        ' controls named that way can act as anchors.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, which is the same state this
                        ' handler sets on docking. The height guard needs the piece above socle1
                        ' by at least one triangle1_1 height, e.g. socle1.Top 400 and height 53
                        ' allow only Top values below 347, so a drop near socle1 docks nothing and
                        ' falls through to the return home at the end.
                        If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter word "triangle" and keeps the
                            ' suffix, so triangle57_3 gives couleur1 = "coul57_3d", and
                            ' couleur_triangle is then called to set couleur for that side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance window of plus or minus 10 pixels around a spot 30 pixels
                            ' right of the anchor. With the anchor at Left 100, Top 200 and the
                            ' piece dropped at Left 136, Top 195, the differences are 6 and -5, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left + 30) <= 10 And triangle57_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts this side. Another value rejects
                                ' the drop; since the piece has not been disabled yet, the reject
                                ' path only moves it home.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with chiffre naming the same side, and
                                    ' its chiffred result is kept as the left number of row 1.
                                    chiffre2d = chiffred
                                    triangle57_6.Top = ctrl.Top
                                    triangle57_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for the Enabled = False
                                    ' tests used in these scans. That is also why it must be
                                    ' re-enabled on every later reject.
                                    triangle57_6.Enabled = False
                                    ' The scan is not left after a dock, so a later name that also
                                    ' lies within range of the new position is tested too and can
                                    ' move the piece again or reject it.
                                    trg1 = 1
                                Else
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour check. Exact equality is used instead of a window because the piece
        ' now sits on the anchor's grid. For example, a piece at Left 130 needs a neighbour at
        ' Left 160 with the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_6.Left + 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                    ' The neighbour's g side accepts only couleur 2 or 4. When it
                                    ' matches, its chiffreg becomes row 2's partner for this
                                    ' piece's 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        ' The piece was disabled when it docked, so a reject has
                                        ' to enable it again; otherwise it would sit at the home
                                        ' spot still counted as placed.
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Above neighbour check: a control exactly 53 pixels higher at the same Left, e.g. piece
        ' Top 153 needs ctrl3.Top 100. Its b side accepts only couleur 3 or 4, and a match sets
        ' chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over names with even suffixes 2, 4 and 6. It runs whether or not a dock
        ' happened, and any disabled one sitting at exactly this piece's coordinates sends the
        ' piece home without opening a window or counting.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle57_6 has an even suffix and,
                            ' once docked and disabled, matches its own coordinates.
                            If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                triangle57_6.Enabled = True
                                triangle57_6.Top = triangle57_1.Top
                                triangle57_6.Left = triangle57_1.Left
                                triangle57_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The window is built only after every side check passed without an early exit. Each
        ' successful drop creates and shows a new calculseul instance.
        If trg1 = 1 Then
            Dim calculs1 As New calculseul
            calculs1.Show()
            ' operation picks the sign for every row. A value outside 1 to 4 leaves row 1's labels
            ' as calculseul created them. Row 1 always pairs the anchor's chiffre2d with this
            ' piece's 1.
            If operation = 1 Then
                calculs1.chiffre1.Text = chiffre2d
                calculs1.chiffre2.Text = chiffre1g
                calculs1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. If chiffre2d is 4, then 4 > 1 gives
                ' "4" then "1". On equal values the Else branch runs and shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) yields only 1 or 2
                ' because Rnd is below 1. For example, 0.3 gives Int(1.6) = 1 and 0.7 gives
                ' Int(2.4) = 2, so the order of the factors is a coin toss.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, in the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was accepted; it pairs chiffre3g
            ' with this piece's 3.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs1.chiffre3.Text = chiffre3g
                    calculs1.chiffre4.Text = chiffre1d
                    calculs1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the neighbour above was accepted; it pairs chiffre4b with
            ' this piece's 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs1.chiffre5.Text = chiffre4b
                    calculs1.chiffre6.Text = chiffre1h
                    calculs1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = ":"
                End If
            End If
            ' Without a right-hand neighbour, row 2 shows "/" in every box and its result box is
            ' disabled, so nothing can be entered there.
            If trd1 = 0 Then
                calculs1.chiffre3.Text = "/"
                calculs1.chiffre4.Text = "/"
                calculs1.resultat2.Text = "/"
                calculs1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs1.chiffre5.Text = "/"
                calculs1.chiffre6.Text = "/"
                calculs1.resultat3.Text = "/"
                calculs1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are missing; with one of them
            ' present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculs1.total.Text = "/"
                calculs1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row's two numbers get the prefix nombrechiffre
            ' & " x", e.g. nombrechiffre 10 gives "10 x". Rows 2 and 3 get it only when their flag
            ' is set.
            If chiffremultiple = 1 Then
                calculs1.m1.Text = nombrechiffre & " x"
                calculs1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs1.m3.Text = nombrechiffre & " x"
                    calculs1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs1.m5.Text = nombrechiffre & " x"
                    calculs1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second try, only when the first docked nothing: the piece now docks 30 pixels to the
        ' left of an anchor, and the anchor's g side is read instead of its d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window around ctrl.Left - 30. With the anchor at Left 100, Top
                                ' 200 and the piece dropped at Left 64, Top 205, the differences
                                ' are -6 and 5, so the piece snaps to Left 70, Top 200.
                                If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left - 30) <= 10 And triangle57_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This side accepts only couleur 2 or 4. A miss sends the
                                    ' piece home; the piece is still enabled at that point.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_6.Top = ctrl.Top
                                        triangle57_6.Left = ctrl.Left - 30
                                        triangle57_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch of the handler
                                        ' and is not reset at the start, so it keeps 1 after later
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the neighbour check looks 30 pixels to the left and
            ' reads that control's d side, accepting couleur 1 to 4 into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check for the control above as in the first try. It reuses chiffre4b, so row 3
            ' again pairs with 6.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap scan runs inside the second-try block even when trg2 stayed 0, and it
            ' may send the piece home before the third try runs.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row 1 pairs the anchor's chiffre2g with 3, and row 2 pairs the left neighbour's
            ' chiffre3d with 1. That is the reverse of the first try, because the anchor is now on
            ' the right.
            If trg2 = 1 Then
                Dim calculs2 As New calculseul
                calculs2.Show()
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = ":"
                End If
                ' Row 2 exists only when a neighbour 30 pixels to the left was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only when the neighbour 53 pixels above was accepted; it pairs
                ' chiffre4b with 6.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4b
                        calculs2.chiffre6.Text = chiffre1h
                        calculs2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = ":"
                    End If
                End If
                ' Each row whose flag stayed 0 is blanked and its result box disabled, the same as
                ' in the first window.
                If trd2 = 0 Then
                    calculs2.chiffre3.Text = "/"
                    calculs2.chiffre4.Text = "/"
                    calculs2.resultat2.Text = "/"
                    calculs2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs2.chiffre5.Text = "/"
                    calculs2.chiffre6.Text = "/"
                    calculs2.resultat3.Text = "/"
                    calculs2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs2.total.Text = "/"
                    calculs2.total.Enabled = False
                End If
                ' The prefix rule is the same as in the first window, applied to the rows present
                ' in this one.
                If chiffremultiple = 1 Then
                    calculs2.m1.Text = nombrechiffre & " x"
                    calculs2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = nombrechiffre & " x"
                        calculs2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = nombrechiffre & " x"
                        calculs2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try, only when neither side dock happened: the piece docks directly below an
        ' anchor, and the anchor's b side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is offset by 53 pixels vertically and 0 horizontally.
                                ' With the anchor at Top 100 and the piece dropped at Top 150, 150
                                ' - 100 - 53 = -3, so the piece snaps to Top 153 at the anchor's
                                ' Left.
                                If triangle57_6.Top - ctrl.Top - 53 <= 10 And triangle57_6.Top - ctrl.Top - 53 >= -10 And triangle57_6.Left - ctrl.Left <= 10 And triangle57_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side accepts only couleur 3 or 4; the result
                                    ' is kept as chiffre2b for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle57_6.Top = ctrl.Top + 53
                                        triangle57_6.Left = ctrl.Left
                                        triangle57_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check as in the second try, storing chiffre3d and setting trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this try the third row comes from the right-hand neighbour, not from one above.
            ' The neighbour's g side must be 2 or 4, and its number goes to chiffre4g with flag
            ' trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_6.Left + 30 = ctrl3.Left And triangle57_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap scan runs once more after the third try, with the same self-name
            ' exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with 6, row 2 pairs chiffre3d with 1, and row 3 pairs
            ' chiffre4g with 3.
            If trg3 = 1 Then
                Dim calculs3 As New calculseul
                calculs3.Show()
                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2b
                    calculs3.chiffre2.Text = chiffre1h
                    calculs3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g
                        calculs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same sign rules, with chiffre4g against this piece's 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4g
                        calculs3.chiffre6.Text = chiffre1d
                        calculs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = ":"
                    End If
                End If
                ' Each missing neighbour blanks its row and disables its result box, as in the
                ' other two windows.
                If trd3 = 0 Then
                    calculs3.chiffre3.Text = "/"
                    calculs3.chiffre4.Text = "/"
                    calculs3.resultat2.Text = "/"
                    calculs3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs3.chiffre5.Text = "/"
                    calculs3.chiffre6.Text = "/"
                    calculs3.resultat3.Text = "/"
                    calculs3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs3.total.Text = "/"
                    calculs3.total.Enabled = False
                End If
                ' The prefix rule is the same as in the other windows, applied to the rows present
                ' in this one.
                If chiffremultiple = 1 Then
                    calculs3.m1.Text = nombrechiffre & " x"
                    calculs3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = nombrechiffre & " x"
                        calculs3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = nombrechiffre & " x"
                        calculs3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no try docked the piece, including drops that failed the height guard, the piece
        ' goes back to triangle57_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_6.Top = triangle57_1.Top
            triangle57_6.Left = triangle57_1.Left
        End If
        ' The counter rises once per release that docked and passed every check. Early Exit Sub
        ' paths never reach this line, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
