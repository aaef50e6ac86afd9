' Handles a mouse-button release on the piece triangle47_6. A right release (value 2) swaps it for
' triangle47_1. Any other release tries to snap it beside a disabled odd-suffix piece, using three
' modes in a fixed order: 30 pixels to the right of the anchor, 30 pixels to the left, or 53
' pixels below it. After a snap, two more exact-position neighbours are looked up, and an overlap
' with a disabled even-suffix piece undoes the drop. A successful placement opens a calculseul
' form that pairs this piece's fixed values with values taken from chiffrage under the chosen
' operation, then raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path that undoes a drop leaves with Exit Sub, which skips the calculseul form and the
    ''' counter. The flags set here decide which later blocks run: mode two runs only if mode one
    ''' did not snap, and mode three only if neither did.
    ''' </summary>
    Private Sub triangle47_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_6.MouseUpEvent
        ' Value 2 is tested before anything else, so this release never snaps a piece or opens a
        ' form; it only changes which of the two pieces is visible and on top.
        If e.button = 2 Then
            triangle47_6.Visible = False
            triangle47_1.Visible = True
            triangle47_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The placement checks below run after a release of
        ' any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each tr flag records one outcome of this release: whether a mode snapped, and whether
        ' each of its two extra neighbours was found. They are cleared first so results from an
        ' earlier release cannot choose the branches below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values 2, 7 and 3 are the piece's side of every pair on the calculseul form.
        ' In mode one, chiffre1g pairs with the snap anchor, chiffre1d with the right neighbour
        ' and chiffre1h with the upper one; modes two and three pair them in other combinations.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 3
        ' Candidate names are "triangle" & a & "_" & b, with a from 1 to 61 and b in 1, 3 and 5,
        ' so only odd-suffix pieces can be anchors. Each name is matched by a full scan of
        ' Panel1.Controls, which makes 183 scans per pass.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, and disabled is the state this
                        ' handler leaves a snapped piece in. The Top test allows a snap only when
                        ' the piece is higher than socle1's top by more than one triangle1_1
                        ' height.
                        If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives "coul12_3d". couleur1 must be set
                            ' before couleur_triangle is called, because couleur is tested right
                            ' after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel box on both axes around the spot 30 pixels right
                            ' of the anchor. For example, an anchor at Left 180, Top 100 accepts a
                            ' drop at Left 212, Top 95, since 212 - 210 = 2 and 95 - 100 = -5.
                            If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left + 30) <= 10 And triangle47_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any code from 1 to 4 accepts this anchor side. Any other code
                                ' falls to the Else branch, which sends the piece back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, so chiffrage reads
                                    ' the entry for the same anchor side. chiffred is copied into
                                    ' chiffre2d at once, before later chiffrage calls can
                                    ' overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to exact coordinates. This matters because
                                    ' the neighbour and overlap checks below use = instead of a
                                    ' tolerance. Disabling the piece marks it as placed, so later
                                    ' drops can use it as an anchor.
                                    triangle47_6.Top = ctrl.Top
                                    triangle47_6.Left = ctrl.Left + 30
                                    triangle47_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close drop on an anchor whose code is refused puts the
                                    ' piece back at triangle47_1's position and ends the handler,
                                    ' so no form opens and the counter stays the same.
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This block runs only after a mode one snap. It looks for a disabled odd-suffix piece
        ' exactly 30 pixels to the right of the snapped piece, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's "g" entry is read, while the anchor above
                                ' used its "d" entry. couleur1 is again set before
                                ' couleur_triangle runs.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap above set whole
                                ' coordinates taken from the anchor.
                                If triangle47_6.Left + 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                    ' Only codes 1 and 4 are accepted for this neighbour. Any
                                    ' other code returns the piece to triangle47_1's place and
                                    ' re-enables it, so it is no longer treated as a disabled
                                    ' anchor.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' This value fills the second row of the form, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is mode one's second neighbour check. It looks for a disabled odd-suffix piece at
        ' the same Left whose Top is exactly 53 less, and reads that piece's "b" entry.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted here, which is a different set
                                    ' from the 1 and 4 used for the right neighbour.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is also written by mode two's upper-neighbour
                                        ' check. Only the value from the mode that actually ran
                                        ' reaches the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the overlap check over even-suffix names (2, 4 and 6). It also runs when mode
        ' one did not snap; in that case it compares the raw drop position, and a match ends the
        ' handler before modes two and three are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle47_6 itself. That name is in this
                            ' even-suffix set and is disabled after a snap, so it would otherwise
                            ' always match its own position.
                            If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                ' A snap above disabled the piece, so re-enabling it undoes the
                                ' placed state. The piece then returns to triangle47_1's spot, and
                                ' Exit Sub skips the form and the counter.
                                triangle47_6.Enabled = True
                                triangle47_6.Top = triangle47_1.Top
                                triangle47_6.Left = triangle47_1.Left
                                triangle47_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The form is built only for a mode one snap. Show runs before the labels are filled, so
        ' the values are written into a window that is already open.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the row's operand and sign labels as the form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value goes first. With chiffre2d = 9 and chiffre1g = 2 the
                ' row reads 9 - 2. Equal values take the Else branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 falls in
                ' [1, 3) and Int gives 1 or 2. This picks the operand order for "x" with equal
                ' odds. Randomize reseeds before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-value-first rule as subtraction. The ":" sign is
                ' set after the operands.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour was found. Otherwise the
            ' block further down writes "/" into it.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The same larger-first rule applies, this time between the right neighbour's
                    ' value and chiffre1d.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row uses the neighbour 53 pixels up, paired with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows "/" in both operand labels and in its result box, and
            ' the result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row was filled. If at least one
            ' was filled, the total box stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand gets a multiplier label; for example,
            ' nombrechiffre = 3 shows "3 x". Labels m3 to m6 are set only for the rows that were
            ' filled.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode two is tried only when mode one did not snap. It mirrors mode one: the anchor lies
        ' to the right of the dropped piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This reads the anchor's "g" entry, where mode one read "d".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 box is used, centred 30 pixels left of the anchor.
                                ' An anchor at Left 180 accepts drops from Left 140 to 160 at a
                                ' Top within 10 of its own.
                                If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left - 30) <= 10 And triangle47_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 1 and 4 allow this snap, the same set used for
                                    ' "g" entries in mode one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_6.Top = ctrl.Top
                                        triangle47_6.Left = ctrl.Left - 30
                                        triangle47_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode. Nothing in this handler
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is mode two's side-neighbour check: a disabled piece exactly 30 pixels to the
            ' left, read with the "d" suffix and accepting codes 1 to 4. Its value goes into
            ' chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This uses the same upward-neighbour rule as mode one: same Left, Top exactly 53
            ' less, codes 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rollback is repeated so it runs after a mode two snap and before the
            ' form opens. When nothing snapped, it checks the raw drop position again.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the mode two form, the first row pairs chiffre2g with chiffre1d, the second pairs
            ' chiffre3d with chiffre1g, and the third pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first, and a tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' The same draw of 1 or 2 decides the operand order for "x".
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' The second row is filled only when the left neighbour was found. Otherwise the
                ' block below writes "/" into it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when the upward neighbour was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If


                ' This blanks unused rows exactly as mode one does, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as mode one, using mode two's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode three is tried only when neither side snap happened. It places the piece below an
        ' anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This reads the anchor's "b" entry, the same suffix used for the
                                ' upward neighbours in the other modes.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The box is centred 53 pixels below the anchor, at the same Left.
                                ' An anchor at Top 100 accepts a Top from 143 to 163 and a Left
                                ' within 10 of its own.
                                If triangle47_6.Top - ctrl.Top - 53 <= 10 And triangle47_6.Top - ctrl.Top - 53 >= -10 And triangle47_6.Left - ctrl.Left <= 10 And triangle47_6.Left - ctrl.Left >= -10 Then
                                    ' Only codes 2 or 4 allow a snap from below.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels below the anchor,
                                        ' which the exact-match neighbour checks that follow
                                        ' depend on.
                                        triangle47_6.Top = ctrl.Top + 53
                                        triangle47_6.Left = ctrl.Left
                                        triangle47_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the left-neighbour check for mode three: a piece exactly 30 pixels left, "d"
            ' suffix, codes 1 to 4. Its value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the right-neighbour check for mode three: a piece exactly 30 pixels right,
            ' "g" suffix, codes 1 or 4. Its value goes into chiffre4g and fills the third row,
            ' whereas in mode one the right neighbour filled the second row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_6.Left + 30 = ctrl3.Left And triangle47_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the final overlap rollback. Because it runs even when no mode snapped, a
            ' drop exactly on a disabled even-suffix piece is always sent back here.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the mode three form, the first row pairs chiffre2b with chiffre1h, the second
            ' pairs chiffre3d with chiffre1g, and the third pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first, and a tie puts chiffre1h first.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second row comes from the left neighbour, under the same operation rules as
                ' the other modes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third row comes from the right neighbour, paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' This blanks unused rows for mode three, using trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, using mode three's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no mode snapped and no earlier path exited, the piece returns to triangle47_1's
        ' position. Enabled is left unchanged because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle47_6.Top = triangle47_1.Top
            triangle47_6.Left = triangle47_1.Left
        End If
        ' The counter rises only for a placement that reached this point. Every rollback path
        ' exits earlier, so undone drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The count is written straight into compteur's Text.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
