' Handles the release of the piece triangle29_1 on Panel1 by trying to snap it next to a piece
' already placed there, checking that each touching side carries an accepted couleur value, and
' opening a calculseul window with one exercise per touching side. Three placement attempts run in
' order: to the right of a placed piece, to its left, then above it. Each later attempt runs only
' when the earlier ones found no anchor. couleur_triangle and chiffrage work through shared
' fields: couleur1 or chiffre is set before the call, and couleur, chiffred, chiffreg or chiffreh
' is read after it. A rejected drop sends the piece back to triangle29_2's position and leaves the
' method. A successful drop raises the counter shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All state lives in form-level fields, and they are overwritten on every release. The result
    ''' therefore depends only on where the piece is when the button comes up and on what
    ''' couleur_triangle and chiffrage report for its neighbours.
    ''' </summary>
    Private Sub triangle29_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_1.MouseUpEvent
        ' Button 2 is the right button. triangle29_1 is hidden and triangle29_2 is shown in front,
        ' and the placement checks below do not run.
        If e.button = 2 Then
            triangle29_1.Visible = False
            triangle29_2.Visible = True
            triangle29_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button except 2 still falls through to the
        ' placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so nothing from an earlier drop carries
        ' over. trg1, trg2 and trg3 record which attempt anchored the piece. The trd and trh flags
        ' record whether a second or third touching side was found in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's three sides, used as the second operand of
        ' each exercise. chiffre1g pairs with a neighbour's d number, chiffre1d with a neighbour's
        ' g number, and chiffre1b with a neighbour's h number.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1b = 3
        ' First attempt: find a placed piece that triangle29_1 can sit directly to the right of.
        ' The numbers 1 to 61 with suffixes 2, 4 and 6 give 183 candidate names, and the whole
        ' Panel1 control list is walked for each name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. A control whose Top is not above
                        ' socle1.Top minus one piece height cannot serve as an anchor in this
                        ' first scan.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". A
                            ' length of 12 covers every suffix built here, the longest being
                            ' "61_6".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it. The call runs for every placed candidate, whether or not
                            ' it lies near the piece.
                            couleur_triangle()
                            ' Snap tolerance is ten pixels each way around the spot 30 px right of
                            ' the anchor, at the same Top. Example: an anchor at Left 120, Top 200
                            ' gives a target of Left 150. A drop at Left 157, Top 195 differs by 7
                            ' and -5 and snaps; a drop at Left 162 differs by 12 and is passed
                            ' over.
                            If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left + 30) <= 10 And triangle29_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side accepts couleur 2 or 4. The g-side checks
                                ' below accept 3 or 4 and the h-side checks accept 1 or 4, so 4 is
                                ' accepted on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is driven the same way as couleur_triangle:
                                    ' chiffre names the side, and the number is read back from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is placed exactly on the grid spot and disabled.
                                    ' This marks it as placed and gives it exact coordinates for
                                    ' the equality-based neighbour tests that follow.
                                    triangle29_1.Top = ctrl.Top
                                    triangle29_1.Left = ctrl.Left + 30
                                    triangle29_1.Enabled = False
                                    ' The scan is not interrupted after a match. Later candidates
                                    ' are compared against the snapped position.
                                    trg1 = 1
                                Else
                                    ' A rejected side sends the piece back to triangle29_2's
                                    ' position. The handler then exits before any window opens or
                                    ' the counter moves.
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour: a placed piece exactly 30 px further right on the same Top touches
        ' this piece's d side with its own g side. The match must be exact because the piece is
        ' already snapped, and no socle1 height filter applies here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Positions are compared with exact equality. A neighbour even one
                                ' pixel off the grid is simply not treated as touching.
                                If triangle29_1.Left + 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after snapping, so the piece is
                                        ' re-enabled as well as moved back. Otherwise it would
                                        ' remain disabled and be counted as placed by later drops.
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed piece with the same Left and a Top exactly 53 px lower touches
        ' this piece's b side with its h side. The right-hand and lower passes set separate flags,
        ' so zero, one or two extra exercises can follow.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is also filled by the lower-neighbour pass of
                                        ' the second attempt and read by both result windows.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over odd-suffixed pieces (1, 3 and 5): if any disabled one sits at exactly
        ' the same Top and Left, the drop is undone. It runs after the neighbour passes but before
        ' the calculseul window is created, so an overlap opens no window and does not raise the
        ' counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle29_1 is itself odd-suffixed and is disabled once snapped, so
                            ' its own name is excluded to keep it from matching itself.
                            If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                triangle29_1.Enabled = True
                                triangle29_1.Top = triangle29_2.Top
                                triangle29_1.Left = triangle29_2.Left
                                triangle29_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul window is created per successful first attempt and shown before its
        ' labels are filled. Row one always exists: chiffre1, signe1 and chiffre2 hold the
        ' anchor's d number and chiffre1g.
        If trg1 = 1 Then
            Dim resultatjeu4seul As New calculseul()
            resultatjeu4seul.Show()
            ' operation selects the sign. With 1 the numbers are added in fixed order, with 2 and
            ' 4 the larger number comes first, and with 3 the order is random. An operation
            ' outside 1 to 4 leaves row one's labels as the window created them.
            If operation = 1 Then
                resultatjeu4seul.chiffre1.Text = chiffre2d
                resultatjeu4seul.chiffre2.Text = chiffre1g
                resultatjeu4seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 and chiffre1g = 7 gives 7 - 5. When the two are equal,
                ' the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    resultatjeu4seul.chiffre1.Text = chiffre2d
                    resultatjeu4seul.chiffre2.Text = chiffre1g
                Else
                    resultatjeu4seul.chiffre1.Text = chiffre1g
                    resultatjeu4seul.chiffre2.Text = chiffre2d
                End If
                resultatjeu4seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3) and Int gives 1 or 2 with equal chance, picking which operand is shown
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultatjeu4seul.chiffre1.Text = chiffre2d
                    resultatjeu4seul.chiffre2.Text = chiffre1g
                Else
                    resultatjeu4seul.chiffre1.Text = chiffre1g
                    resultatjeu4seul.chiffre2.Text = chiffre2d
                End If
                resultatjeu4seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the shown
                ' dividend is never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    resultatjeu4seul.chiffre1.Text = chiffre2d
                    resultatjeu4seul.chiffre2.Text = chiffre1g
                Else
                    resultatjeu4seul.chiffre1.Text = chiffre1g
                    resultatjeu4seul.chiffre2.Text = chiffre2d
                End If
                resultatjeu4seul.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultatjeu4seul.chiffre3.Text = chiffre3g
                    resultatjeu4seul.chiffre4.Text = chiffre1d
                    resultatjeu4seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultatjeu4seul.chiffre3.Text = chiffre3g
                        resultatjeu4seul.chiffre4.Text = chiffre1d
                    Else
                        resultatjeu4seul.chiffre3.Text = chiffre1d
                        resultatjeu4seul.chiffre4.Text = chiffre3g
                    End If
                    resultatjeu4seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' mul is redrawn for each row, so each multiplication row gets its own random
                    ' operand order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatjeu4seul.chiffre3.Text = chiffre3g
                        resultatjeu4seul.chiffre4.Text = chiffre1d
                    Else
                        resultatjeu4seul.chiffre3.Text = chiffre1d
                        resultatjeu4seul.chiffre4.Text = chiffre3g
                    End If
                    resultatjeu4seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultatjeu4seul.chiffre3.Text = chiffre3g
                        resultatjeu4seul.chiffre4.Text = chiffre1d
                    Else
                        resultatjeu4seul.chiffre3.Text = chiffre1d
                        resultatjeu4seul.chiffre4.Text = chiffre3g
                    End If
                    resultatjeu4seul.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the lower neighbour was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultatjeu4seul.chiffre5.Text = chiffre4h
                    resultatjeu4seul.chiffre6.Text = chiffre1b
                    resultatjeu4seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultatjeu4seul.chiffre5.Text = chiffre4h
                        resultatjeu4seul.chiffre6.Text = chiffre1b
                    Else
                        resultatjeu4seul.chiffre5.Text = chiffre1b
                        resultatjeu4seul.chiffre6.Text = chiffre4h
                    End If
                    resultatjeu4seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatjeu4seul.chiffre5.Text = chiffre4h
                        resultatjeu4seul.chiffre6.Text = chiffre1b
                    Else
                        resultatjeu4seul.chiffre5.Text = chiffre1b
                        resultatjeu4seul.chiffre6.Text = chiffre4h
                    End If
                    resultatjeu4seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultatjeu4seul.chiffre5.Text = chiffre4h
                        resultatjeu4seul.chiffre6.Text = chiffre1b
                    Else
                        resultatjeu4seul.chiffre5.Text = chiffre1b
                        resultatjeu4seul.chiffre6.Text = chiffre4h
                    End If
                    resultatjeu4seul.signe3.Text = ":"
                End If
            End If
            ' A missing row is blanked with "/" and its answer box resultat2 is disabled, so no
            ' answer can be typed there.
            If trd1 = 0 Then
                resultatjeu4seul.chiffre3.Text = "/"
                resultatjeu4seul.chiffre4.Text = "/"
                resultatjeu4seul.resultat2.Text = "/"
                resultatjeu4seul.resultat2.Enabled = False
            End If
            ' The same blanking applies to row three and resultat3 when no lower neighbour touches
            ' the piece.
            If trh1 = 0 Then
                resultatjeu4seul.chiffre5.Text = "/"
                resultatjeu4seul.chiffre6.Text = "/"
                resultatjeu4seul.resultat3.Text = "/"
                resultatjeu4seul.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing. A window with a single
            ' exercise therefore has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                resultatjeu4seul.total.Text = "/"
                resultatjeu4seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each shown operand read nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3 to m6 are set only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                resultatjeu4seul.m1.Text = nombrechiffre & " x"
                resultatjeu4seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultatjeu4seul.m3.Text = nombrechiffre & " x"
                    resultatjeu4seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultatjeu4seul.m5.Text = nombrechiffre & " x"
                    resultatjeu4seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when the first found no anchor: the piece sits 30 px left
        ' of a placed piece whose g side (couleur 3 or 4) meets this piece's d side. The number
        ' read is stored in chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 px window is centred on ctrl.Left - 30 at the same Top.
                                ' Example: an anchor at Left 120 gives a target of 90, so a drop
                                ' at Left 84 (difference -6) snaps.
                                If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left - 30) <= 10 And triangle29_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_1.Top = ctrl.Top
                                        triangle29_1.Left = ctrl.Left - 30
                                        triangle29_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the snapped piece: exactly 30 px further left on the same
            ' Top, with its d side (couleur 2 or 4) meeting this piece's g side. The result is
            ' stored in chiffre3d and flagged in trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact-equality rule here is the same as in the first
                                    ' attempt's neighbour passes.
                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour, same rule as in the first attempt: same Left, Top exactly 53 px
            ' lower, h side accepting couleur 1 or 4. It is flagged in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in the first attempt. On this path it is reached only after
            ' the first attempt found nothing.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Result window for the second attempt. Row one pairs chiffre2g with chiffre1d, row
            ' two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b,
            ' with the same sign and ordering rules as the first window.
            If trg2 = 1 Then
                Dim resultatjeu4seul2 As New calculseul()
                resultatjeu4seul2.Show()
                If operation = 1 Then
                    resultatjeu4seul2.chiffre1.Text = chiffre2g
                    resultatjeu4seul2.chiffre2.Text = chiffre1d
                    resultatjeu4seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 3 gives 9 - 3. With chiffre2g = 2,
                    ' the order becomes 3 - 2.
                    If chiffre2g > chiffre1d Then
                        resultatjeu4seul2.chiffre1.Text = chiffre2g
                        resultatjeu4seul2.chiffre2.Text = chiffre1d
                    Else
                        resultatjeu4seul2.chiffre1.Text = chiffre1d
                        resultatjeu4seul2.chiffre2.Text = chiffre2g
                    End If
                    resultatjeu4seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatjeu4seul2.chiffre1.Text = chiffre2g
                        resultatjeu4seul2.chiffre2.Text = chiffre1d
                    Else
                        resultatjeu4seul2.chiffre1.Text = chiffre1d
                        resultatjeu4seul2.chiffre2.Text = chiffre2g
                    End If
                    resultatjeu4seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultatjeu4seul2.chiffre1.Text = chiffre2g
                        resultatjeu4seul2.chiffre2.Text = chiffre1d
                    Else
                        resultatjeu4seul2.chiffre1.Text = chiffre1d
                        resultatjeu4seul2.chiffre2.Text = chiffre2g
                    End If
                    resultatjeu4seul2.signe1.Text = ":"
                End If
                ' Row two exists only when trd2 was set by the left-hand neighbour pass.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultatjeu4seul2.chiffre3.Text = chiffre3d
                        resultatjeu4seul2.chiffre4.Text = chiffre1g
                        resultatjeu4seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatjeu4seul2.chiffre3.Text = chiffre3d
                            resultatjeu4seul2.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul2.chiffre3.Text = chiffre1g
                            resultatjeu4seul2.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatjeu4seul2.chiffre3.Text = chiffre3d
                            resultatjeu4seul2.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul2.chiffre3.Text = chiffre1g
                            resultatjeu4seul2.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatjeu4seul2.chiffre3.Text = chiffre3d
                            resultatjeu4seul2.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul2.chiffre3.Text = chiffre1g
                            resultatjeu4seul2.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul2.signe2.Text = ":"
                    End If
                End If
                ' Row three exists only when trh2 was set by the lower-neighbour pass.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultatjeu4seul2.chiffre5.Text = chiffre4h
                        resultatjeu4seul2.chiffre6.Text = chiffre1b
                        resultatjeu4seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatjeu4seul2.chiffre5.Text = chiffre4h
                            resultatjeu4seul2.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul2.chiffre5.Text = chiffre1b
                            resultatjeu4seul2.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatjeu4seul2.chiffre5.Text = chiffre4h
                            resultatjeu4seul2.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul2.chiffre5.Text = chiffre1b
                            resultatjeu4seul2.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatjeu4seul2.chiffre5.Text = chiffre4h
                            resultatjeu4seul2.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul2.chiffre5.Text = chiffre1b
                            resultatjeu4seul2.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their answer boxes disabled, exactly as in the
                ' first window.
                If trd2 = 0 Then
                    resultatjeu4seul2.chiffre3.Text = "/"
                    resultatjeu4seul2.chiffre4.Text = "/"
                    resultatjeu4seul2.resultat2.Text = "/"
                    resultatjeu4seul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultatjeu4seul2.chiffre5.Text = "/"
                    resultatjeu4seul2.chiffre6.Text = "/"
                    resultatjeu4seul2.resultat3.Text = "/"
                    resultatjeu4seul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultatjeu4seul2.total.Text = "/"
                    resultatjeu4seul2.total.Enabled = False
                End If
                ' The m labels follow the same rule as the first window: m1 and m2 always, and the
                ' others only for rows that exist.
                If chiffremultiple = 1 Then
                    resultatjeu4seul2.m1.Text = nombrechiffre & " x"
                    resultatjeu4seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultatjeu4seul2.m3.Text = nombrechiffre & " x"
                        resultatjeu4seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultatjeu4seul2.m5.Text = nombrechiffre & " x"
                        resultatjeu4seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side attempt anchored: the piece sits 53 px
        ' above a placed piece whose h side (couleur 1 or 4) meets this piece's b side. The number
        ' read is stored in chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on Top = ctrl.Top - 53 at the same Left.
                                ' Example: with ctrl.Top 200, a drop at Top 150 gives 150 - 200 +
                                ' 53 = 3, which is within range, and the piece snaps to Top 147.
                                If triangle29_1.Top - ctrl.Top + 53 <= 10 And triangle29_1.Top - ctrl.Top + 53 >= -10 And triangle29_1.Left - ctrl.Left <= 10 And triangle29_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle29_1.Top = ctrl.Top - 53
                                        triangle29_1.Left = ctrl.Left
                                        triangle29_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the piece placed on top: exactly 30 px left on the same Top,
            ' with its d side accepting couleur 2 or 4. The result is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour: exactly 30 px right on the same Top, with its g side accepting
            ' couleur 3 or 4. The result is stored in chiffre3g. Both side passes raise the same
            ' trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle29_1.Left + 30 = ctrl3.Left And triangle29_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in the first two attempts. It runs before this attempt's
            ' window is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result window for the third attempt. Row one pairs chiffre2h with chiffre1b, and row
            ' two, when trd3 is 1, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim resultatjeu4seul3 As New calculseul()
                resultatjeu4seul3.Show()
                If operation = 1 Then
                    resultatjeu4seul3.chiffre1.Text = chiffre2h
                    resultatjeu4seul3.chiffre2.Text = chiffre1b
                    resultatjeu4seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 4 and chiffre1b = 3 gives 4 - 3, or 4 : 3 when
                    ' operation is 4.
                    If chiffre2h > chiffre1b Then
                        resultatjeu4seul3.chiffre1.Text = chiffre2h
                        resultatjeu4seul3.chiffre2.Text = chiffre1b
                    Else
                        resultatjeu4seul3.chiffre1.Text = chiffre1b
                        resultatjeu4seul3.chiffre2.Text = chiffre2h
                    End If
                    resultatjeu4seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultatjeu4seul3.chiffre1.Text = chiffre2h
                        resultatjeu4seul3.chiffre2.Text = chiffre1b
                    Else
                        resultatjeu4seul3.chiffre1.Text = chiffre1b
                        resultatjeu4seul3.chiffre2.Text = chiffre2h
                    End If
                    resultatjeu4seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultatjeu4seul3.chiffre1.Text = chiffre2h
                        resultatjeu4seul3.chiffre2.Text = chiffre1b
                    Else
                        resultatjeu4seul3.chiffre1.Text = chiffre1b
                        resultatjeu4seul3.chiffre2.Text = chiffre2h
                    End If
                    resultatjeu4seul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultatjeu4seul3.chiffre3.Text = chiffre3d
                        resultatjeu4seul3.chiffre4.Text = chiffre1g
                        resultatjeu4seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatjeu4seul3.chiffre3.Text = chiffre3d
                            resultatjeu4seul3.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul3.chiffre3.Text = chiffre1g
                            resultatjeu4seul3.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatjeu4seul3.chiffre3.Text = chiffre3d
                            resultatjeu4seul3.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul3.chiffre3.Text = chiffre1g
                            resultatjeu4seul3.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatjeu4seul3.chiffre3.Text = chiffre3d
                            resultatjeu4seul3.chiffre4.Text = chiffre1g
                        Else
                            resultatjeu4seul3.chiffre3.Text = chiffre1g
                            resultatjeu4seul3.chiffre4.Text = chiffre3d
                        End If
                        resultatjeu4seul3.signe2.Text = ":"
                    End If
                End If
                ' trh3 keeps the 0 it received at the start of the handler, so on this path row
                ' three is handled by the blanking step below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultatjeu4seul3.chiffre5.Text = chiffre4h
                        resultatjeu4seul3.chiffre6.Text = chiffre1b
                        resultatjeu4seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatjeu4seul3.chiffre5.Text = chiffre4h
                            resultatjeu4seul3.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul3.chiffre5.Text = chiffre1b
                            resultatjeu4seul3.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultatjeu4seul3.chiffre5.Text = chiffre4h
                            resultatjeu4seul3.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul3.chiffre5.Text = chiffre1b
                            resultatjeu4seul3.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatjeu4seul3.chiffre5.Text = chiffre4h
                            resultatjeu4seul3.chiffre6.Text = chiffre1b
                        Else
                            resultatjeu4seul3.chiffre5.Text = chiffre1b
                            resultatjeu4seul3.chiffre6.Text = chiffre4h
                        End If
                        resultatjeu4seul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking works as in the other two windows. With trh3 at 0, the total is blanked
                ' whenever trd3 is also 0.
                If trd3 = 0 Then
                    resultatjeu4seul3.chiffre3.Text = "/"
                    resultatjeu4seul3.chiffre4.Text = "/"
                    resultatjeu4seul3.resultat2.Text = "/"
                    resultatjeu4seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultatjeu4seul3.chiffre5.Text = "/"
                    resultatjeu4seul3.chiffre6.Text = "/"
                    resultatjeu4seul3.resultat3.Text = "/"
                    resultatjeu4seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultatjeu4seul3.total.Text = "/"
                    resultatjeu4seul3.total.Enabled = False
                End If
                ' The m labels follow the same rule as the other windows and are tied to trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    resultatjeu4seul3.m1.Text = nombrechiffre & " x"
                    resultatjeu4seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultatjeu4seul3.m3.Text = nombrechiffre & " x"
                        resultatjeu4seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultatjeu4seul3.m5.Text = nombrechiffre & " x"
                        resultatjeu4seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful drop, however many exercises the window holds.
        ' Drops rejected by any early exit never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total as text after each successful drop.
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor, so the piece goes back to triangle29_2's position. On this
        ' path it was never disabled, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_1.Top = triangle29_2.Top
            triangle29_1.Left = triangle29_2.Left
        End If
    End Sub

End Class
