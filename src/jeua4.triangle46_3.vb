' Handles the mouse release over triangle46_3. It tries to snap that piece next to a piece already
' placed in Panel1, checks the couleur value of each neighbour it touches, and opens a calculseul
' form with one arithmetic line per neighbour. Three placements are tried in order: to the right
' of an anchor (trg1), to its left (trg2), then above it (trg3), and a later one runs only when
' the earlier ones matched nothing. Each placement finds an anchor within 10 pixels, looks for
' more neighbours at exact offsets of 30 pixels sideways and 53 pixels down, rejects an overlap,
' and then fills the form. The handler works through shared class state: it sets couleur1 or
' chiffre before calling couleur_triangle or chiffrage, and reads couleur, chiffreg, chiffred or
' chiffreh right after. A rejected drop sends the piece back to triangle46_2's position, and an
' accepted one increments compteurtriangle.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The AxTransPicture event arguments carry the button as a number, where 2 is the right button
    ''' and 1 the left. Any other value skips both branches at the top, leaves _mouseDown untouched
    ''' and still runs the whole snap logic.
    ''' </summary>
    Private Sub triangle46_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As __TransPictureCtl_MouseUpEvent) Handles triangle46_3.MouseUpEvent
        ' The right button hides this piece and shows triangle46_4 in front instead. The snap logic
        ' below does not run for triangle46_3 after a right release.
        If e.button = 2 Then
            triangle46_3.Visible = False
            triangle46_4.Visible = True
            triangle46_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. It is cleared before any placement check, so a
        ' rejected drop also ends with the flag off.
        If e.button = 1 Then _mouseDown = False
        ' All nine match flags are class fields and are reset on every release. Without this, a
        ' match from an earlier drop could make this drop open a calculseul form or bump the
        ' counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed operands of this piece. chiffre1g is shown with chiffre2d or
        ' chiffre3d, chiffre1d with chiffre2g or chiffre3g, and chiffre1b with chiffre2h or
        ' chiffre4h.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 6
        ' The first placement puts triangle46_3 to the right of an anchor. The loops build every
        ' name from triangle1_2 to triangle61_6 with an even suffix of 2, 4 or 6, which is 183
        ' names. Each name is compared against every control in Panel1, and a name with no control
        ' never matches.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed, with Enabled = False. Its Top must
                        ' also lie more than one triangle1_1 height above socle1.Top. The
                        ' neighbour passes further down have no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 becomes coul12_4d. The trailing letter picks which
                            ' entry of the neighbour is asked about. Here it is d, because the
                            ' anchor lies to the left of the piece.
                            couleur1 = "coul" & (Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The target is (ctrl.Left + 30, ctrl.Top), with an inclusive
                            ' tolerance of 10 pixels each way. For example, an anchor at Left 100,
                            ' Top 200 and a release at Left 137, Top 195 give differences of 7 and
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left + 30) <= 10 And triangle46_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side, only couleur 1 or 4 accepts the anchor.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12) & "d")
                                    ' chiffrage is called with chiffre naming the same entry that
                                    ' couleur1 named. Its chiffred result becomes the anchor's
                                    ' operand in row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Top and Left are copied exactly from the anchor. The later
                                    ' equality tests on +30, -30 and +53 depend on this.
                                    triangle46_3.Top = ctrl.Top
                                    triangle46_3.Left = ctrl.Left + 30
                                    ' Disabling marks triangle46_3 as placed, the same state the
                                    ' loops test on other pieces. The scan carries on afterwards,
                                    ' so a later anchor within range of the new position can move
                                    ' the piece again.
                                    triangle46_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This is the rejection path. The piece goes back to
                                    ' triangle46_2's Top and Left and the handler returns, so no
                                    ' later pass, form or counter update runs.
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' For row 2, the code looks for a neighbour on the right, reading its g entry.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this scan accepts a disabled piece at any
                            ' height.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' The equality is exact because the first pass has already set Top
                                ' and Left to exact anchor-relative values. A piece that is only
                                ' close does not count.
                                If (triangle46_3.Left + 30) = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                    ' This side accepts couleur 1 through 4. Any other value
                                    ' undoes the snap, re-enables the piece and returns before the
                                    ' form is created.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre3g feeds row 2, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' For row 3, the code looks for a placed piece directly below: same Left and exactly 53
        ' pixels lower, read through its h entry. Only couleur 2 or 4 accepts it.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' 53 pixels is the vertical step used throughout this handler. The
                                ' same value is used when the piece is snapped above an anchor.
                                If (triangle46_3.Top + 53) = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        ' chiffre4h feeds row 3, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' The overlap check scans names with odd suffixes (1, 3, 5) for a placed piece at exactly
        ' the same Top and Left. It runs before the form is created, so an overlap cancels the
        ' drop with no form and no count. The name test stops triangle46_3, whose own suffix is
        ' odd and which is disabled after a snap, from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The check also runs when no anchor was found. In that case it tests
                            ' the raw release position.
                            If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                triangle46_3.Enabled = True
                                triangle46_3.Top = triangle46_2.Top
                                triangle46_3.Left = triangle46_2.Left
                                triangle46_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Row 1 always pairs the anchor's value with this piece's facing operand, and operation
        ' picks the sign. A value of operation outside 1 to 4 leaves every operand and sign text
        ' unset by this handler.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on every accepted drop. It is shown before its
            ' labels are filled, and the handler keeps no reference to it after returning.
            Dim calcule As New calculseul
            calcule.Show()
            If operation = 1 Then
                calcule.chiffre1.Text = chiffre2d
                calcule.chiffre2.Text = chiffre1g
                calcule.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 2 and chiffre1g = 3,
                ' the line reads 3 - 2. Equal values take the Else branch, which only swaps two
                ' equal numbers.
                If chiffre2d > chiffre1g Then
                    calcule.chiffre1.Text = chiffre2d
                    calcule.chiffre2.Text = chiffre1g
                Else
                    calcule.chiffre1.Text = chiffre1g
                    calcule.chiffre2.Text = chiffre2d
                End If
                calcule.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2, because Rnd returns a value from 0 up to but not
                ' including 1. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcule.chiffre1.Text = chiffre2d
                    calcule.chiffre2.Text = chiffre1g
                Else
                    calcule.chiffre1.Text = chiffre1g
                    calcule.chiffre2.Text = chiffre2d
                End If
                calcule.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands by size in the same way as subtraction, larger
                ' value first.
                If chiffre2d > chiffre1g Then
                    calcule.chiffre1.Text = chiffre2d
                    calcule.chiffre2.Text = chiffre1g
                Else
                    calcule.chiffre1.Text = chiffre1g
                    calcule.chiffre2.Text = chiffre2d
                End If
                calcule.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was accepted. The same four
            ' operation cases apply, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcule.chiffre3.Text = chiffre3g
                    calcule.chiffre4.Text = chiffre1d
                    calcule.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcule.chiffre3.Text = chiffre3g
                        calcule.chiffre4.Text = chiffre1d
                    Else
                        calcule.chiffre3.Text = chiffre1d
                        calcule.chiffre4.Text = chiffre3g
                    End If
                    calcule.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so two rows of one multiplication form
                    ' can have their operands in different orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcule.chiffre3.Text = chiffre3g
                        calcule.chiffre4.Text = chiffre1d
                    Else
                        calcule.chiffre3.Text = chiffre1d
                        calcule.chiffre4.Text = chiffre3g
                    End If
                    calcule.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcule.chiffre3.Text = chiffre3g
                        calcule.chiffre4.Text = chiffre1d
                    Else
                        calcule.chiffre3.Text = chiffre1d
                        calcule.chiffre4.Text = chiffre3g
                    End If
                    calcule.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise needs the neighbour below, and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcule.chiffre5.Text = chiffre4h
                    calcule.chiffre6.Text = chiffre1b
                    calcule.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcule.chiffre5.Text = chiffre4h
                        calcule.chiffre6.Text = chiffre1b
                    Else
                        calcule.chiffre5.Text = chiffre1b
                        calcule.chiffre6.Text = chiffre4h
                    End If
                    calcule.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcule.chiffre5.Text = chiffre4h
                        calcule.chiffre6.Text = chiffre1b
                    Else
                        calcule.chiffre5.Text = chiffre1b
                        calcule.chiffre6.Text = chiffre4h
                    End If
                    calcule.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcule.chiffre5.Text = chiffre4h
                        calcule.chiffre6.Text = chiffre1b
                    Else
                        calcule.chiffre5.Text = chiffre1b
                        calcule.chiffre6.Text = chiffre4h
                    End If
                    calcule.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows a slash in both operands and in its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                calcule.chiffre3.Text = "/"
                calcule.chiffre4.Text = "/"
                calcule.resultat2.Text = "/"
                calcule.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcule.chiffre5.Text = "/"
                calcule.chiffre6.Text = "/"
                calcule.resultat3.Text = "/"
                calcule.resultat3.Enabled = False
            End If
            ' When row 1 is the only line, the total box also gets a slash and is disabled. With
            ' at least one extra row, the total is left as the form created it.
            If trd1 = 0 And trh1 = 0 Then
                calcule.total.Text = "/"
                calcule.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand label of a filled row gets the prefix
            ' nombrechiffre followed by " x". For example, nombrechiffre 10 gives "10 x". Rows
            ' left as slashes do not get the prefix.
            If chiffremultiple = 1 Then
                calcule.m1.Text = nombrechiffre & " x"
                calcule.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcule.m3.Text = nombrechiffre & " x"
                    calcule.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcule.m5.Text = nombrechiffre & " x"
                    calcule.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second placement is tried only when no right-side anchor matched. It puts
        ' triangle46_3 to the left of an anchor, reads the anchor's g entry, and accepts couleur 1
        ' to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' For example, an anchor at Left 100 and a release at Left 65 give
                                ' 65 - (100 - 30) = -5. That is inside the tolerance, so the piece
                                ' snaps to Left 70 at the anchor's Top.
                                If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left - 30) <= 10 And triangle46_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' Snapping to the exact position lets the neighbour passes
                                        ' that follow use exact comparisons.
                                        triangle46_3.Top = ctrl.Top
                                        triangle46_3.Left = ctrl.Left - 30
                                        triangle46_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' On this path, row 2 looks for a placed piece exactly 30 pixels to the left, read
            ' through its d entry, and only couleur 1 or 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If (triangle46_3.Left - 30) = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            ' chiffre3d is shown against chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The neighbour below is checked exactly as in the first placement, and it writes the
            ' same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If (triangle46_3.Top + 53) = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap check, repeated after this placement's neighbour passes and
            ' before its form is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Rows are filled as in the first placement but with the sides mirrored: chiffre2g
            ' against chiffre1d in row 1, and chiffre3d against chiffre1g in row 2.
            If trg2 = 1 Then
                Dim calcule As New calculseul
                calcule.Show()
                If operation = 1 Then
                    calcule.chiffre1.Text = chiffre2g
                    calcule.chiffre2.Text = chiffre1d
                    calcule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcule.chiffre1.Text = chiffre2g
                        calcule.chiffre2.Text = chiffre1d
                    Else
                        calcule.chiffre1.Text = chiffre1d
                        calcule.chiffre2.Text = chiffre2g
                    End If
                    calcule.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcule.chiffre1.Text = chiffre2g
                        calcule.chiffre2.Text = chiffre1d
                    Else
                        calcule.chiffre1.Text = chiffre1d
                        calcule.chiffre2.Text = chiffre2g
                    End If
                    calcule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcule.chiffre1.Text = chiffre2g
                        calcule.chiffre2.Text = chiffre1d
                    Else
                        calcule.chiffre1.Text = chiffre1d
                        calcule.chiffre2.Text = chiffre2g
                    End If
                    calcule.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcule.chiffre3.Text = chiffre3d
                        calcule.chiffre4.Text = chiffre1g
                        calcule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcule.chiffre5.Text = chiffre4h
                        calcule.chiffre6.Text = chiffre1b
                        calcule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcule.chiffre3.Text = "/"
                    calcule.chiffre4.Text = "/"
                    calcule.resultat2.Text = "/"
                    calcule.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcule.chiffre5.Text = "/"
                    calcule.chiffre6.Text = "/"
                    calcule.resultat3.Text = "/"
                    calcule.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcule.total.Text = "/"
                    calcule.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcule.m1.Text = nombrechiffre & " x"
                    calcule.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcule.m3.Text = nombrechiffre & " x"
                        calcule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcule.m5.Text = nombrechiffre & " x"
                        calcule.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third placement is tried only when neither side placement matched. It puts
        ' triangle46_3 directly above an anchor, 53 pixels higher at the same Left, reads the
        ' anchor's h entry, and accepts only couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' The test compares Top with ctrl.Top - 53. For example, an anchor
                                ' at Top 300 and a release at Top 250 give 250 - 300 + 53 = 3. The
                                ' piece then snaps to Top 247 at the anchor's Left, provided Left
                                ' is also within 10.
                                If triangle46_3.Top - ctrl.Top + 53 <= 10 And triangle46_3.Top - ctrl.Top + 53 >= -10 And triangle46_3.Left - ctrl.Left <= 10 And triangle46_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle46_3.Top = ctrl.Top - 53
                                        triangle46_3.Left = ctrl.Left
                                        triangle46_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' On this path, both side neighbours are searched, the left one first through its d
            ' entry. Either one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' As in the other placements, the match is exact against the
                                    ' snapped position.
                                    If (triangle46_3.Left - 30) = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The right-hand neighbour is read through its g entry, with couleur 1 to 4 accepted,
            ' and its value is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If (triangle46_3.Left + 30) = ctrl3.Left And triangle46_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the overlap check for the third placement. It again runs before any form is
            ' created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And ctrl4.Name <> "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs chiffre2h from the anchor below with chiffre1b. Row 2 shows chiffre3d
            ' against chiffre1g whenever trd3 is set.
            If trg3 = 1 Then
                Dim calcule As New calculseul
                calcule.Show()
                If operation = 1 Then
                    calcule.chiffre1.Text = chiffre2h
                    calcule.chiffre2.Text = chiffre1b
                    calcule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcule.chiffre1.Text = chiffre2h
                        calcule.chiffre2.Text = chiffre1b
                    Else
                        calcule.chiffre1.Text = chiffre1b
                        calcule.chiffre2.Text = chiffre2h
                    End If
                    calcule.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcule.chiffre1.Text = chiffre2h
                        calcule.chiffre2.Text = chiffre1b
                    Else
                        calcule.chiffre1.Text = chiffre1b
                        calcule.chiffre2.Text = chiffre2h
                    End If
                    calcule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcule.chiffre1.Text = chiffre2h
                        calcule.chiffre2.Text = chiffre1b
                    Else
                        calcule.chiffre1.Text = chiffre1b
                        calcule.chiffre2.Text = chiffre2h
                    End If
                    calcule.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcule.chiffre3.Text = chiffre3d
                        calcule.chiffre4.Text = chiffre1g
                        calcule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcule.chiffre3.Text = chiffre3d
                            calcule.chiffre4.Text = chiffre1g
                        Else
                            calcule.chiffre3.Text = chiffre1g
                            calcule.chiffre4.Text = chiffre3d
                        End If
                        calcule.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcule.chiffre5.Text = chiffre4h
                        calcule.chiffre6.Text = chiffre1b
                        calcule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcule.chiffre5.Text = chiffre4h
                            calcule.chiffre6.Text = chiffre1b
                        Else
                            calcule.chiffre5.Text = chiffre1b
                            calcule.chiffre6.Text = chiffre4h
                        End If
                        calcule.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcule.chiffre3.Text = "/"
                    calcule.chiffre4.Text = "/"
                    calcule.resultat2.Text = "/"
                    calcule.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcule.chiffre5.Text = "/"
                    calcule.chiffre6.Text = "/"
                    calcule.resultat3.Text = "/"
                    calcule.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcule.total.Text = "/"
                    calcule.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule here: only the first row and the
                ' rows that were filled get them.
                If chiffremultiple = 1 Then
                    calcule.m1.Text = nombrechiffre & " x"
                    calcule.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcule.m3.Text = nombrechiffre & " x"
                        calcule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcule.m5.Text = nombrechiffre & " x"
                        calcule.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up by one per accepted drop, however many neighbours matched, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched, so the piece returns to triangle46_2's position. Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_3.Top = triangle46_2.Top
            triangle46_3.Left = triangle46_2.Left
        End If
    End Sub
End Class
