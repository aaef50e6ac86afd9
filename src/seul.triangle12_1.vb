' Handles the release of the draggable triangle12_1 piece on Panel1: a right click swaps it for
' triangle12_2, and any other release tries to snap it beside pieces already placed. Three anchor
' positions are tried in turn: right of a placed piece, then left of one, then above one. Each
' uses a 10-pixel tolerance, a colour check through couleur_triangle and a number lookup through
' chiffrage, both exchanged through shared fields. Once snapped, the handler looks for further
' neighbours at exact offsets of 30 pixels sideways or 53 pixels below, and it cancels the drop
' when another placed odd-numbered piece already holds the spot. A successful drop opens a new
' calculseul window whose rows pair this piece's fixed numbers with the neighbours' numbers. A
' rejected drop returns the piece to triangle12_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection copies triangle12_2's Top and Left into triangle12_1, so triangle12_2 acts
    ''' as the home position. Enabled = False is the placed marker on both sides: anchors and
    ''' neighbours are recognised by it, and triangle12_1 sets it on itself when it snaps.
    ''' </summary>
    Private Sub triangle12_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_1.MouseUpEvent
        ' The right button swaps the visible piece for triangle12_2. The drop checks below do not
        ' run.
        If e.button = 2 Then
            triangle12_1.Visible = False
            triangle12_2.Visible = True
            triangle12_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than the right
        ' one still runs all the drop checks below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg, trd and trh with suffix 1, 2 or 3 record, for attempts 1 to 3, that the anchor, a
        ' side neighbour and a lower neighbour were found. They are reset on every release so that
        ' flags from an earlier drop never decide this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers. chiffre1g is paired with a neighbour's d-edge number,
        ' chiffre1d with a neighbour's g-edge number, and chiffre1b with an h-edge number when the
        ' calculation rows are built.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        ' Attempt 1: find a placed piece that triangle12_1 can sit directly to the right of. Only
        ' names with suffix _2, _4 or _6 for pieces 1 to 61 are searched. Each of those 183 names
        ' rescans all of Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' triangle, ctrl, a, b and the later loop variables are not declared in this
                ' handler and are reused by all three attempts.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as placed. An anchor must also have a Top
                        ' smaller than socle1's Top minus one piece height, taken from
                        ' triangle1_1. The neighbour searches further down do not apply this
                        ' height condition.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle23_4 gives the key coul23_4d for that piece's d edge. The
                            ' key is set before couleur_triangle runs, and the test below then
                            ' reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap test with an inclusive 10-pixel tolerance on both axes, centred
                            ' 30 pixels right of the anchor. Example: anchor at Top 100, Left 200
                            ' and a drop at Top 105, Left 222 give differences 5 and 222 − 230 =
                            ' −8, both in range, so the piece snaps to Top 100, Left 230.
                            If (triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10) And (triangle12_1.Left - (ctrl.Left + 30) <= 10 And triangle12_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d edge accepts colour 1 or 4. Throughout this handler colour 4
                                ' is accepted on every edge kind, while g edges accept 3 and h
                                ' edges accept 2.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage receives the same key, and its result for a d edge
                                    ' is read back from chiffred and kept as the anchor's number
                                    ' for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle12_1.Top = ctrl.Top
                                    triangle12_1.Left = ctrl.Left + 30
                                    ' Disabling triangle12_1 marks it as placed, using the same
                                    ' marker that made the anchor count.
                                    triangle12_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch at a snapping position sends the piece
                                    ' home and leaves the handler at once. No calculation window
                                    ' opens and the counter is not raised.
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece at a snapped position, the right-hand neighbour is matched by exact
        ' equality, 30 pixels further right at the same Top. It counts only when its coordinates
        ' line up to the pixel.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Here only the disabled state is required; the height condition used
                            ' for anchors is not checked.
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces this piece, so the key ends in g
                                ' and colours 3 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle12_1.Left + 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g number goes into chiffre3g, which row
                                        ' 2 pairs with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the placement. Besides moving home,
                                        ' triangle12_1 is re-enabled because it was disabled when
                                        ' it snapped.
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed piece exactly 53 pixels below at the same Left, read through
        ' its h key with colours 2 or 4 accepted. Its number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Example: the piece snapped at Top 100, Left 230 matches only a
                                ' neighbour at exactly Top 153, Left 230.
                                If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run whether or not an anchor was found. If a disabled piece with suffix
        ' _1, _3 or _5 sits at exactly the same Top and Left, the drop is cancelled. triangle12_1
        ' is excluded by name so it never collides with itself. Flags and numbers set above stay
        ' as they are, but the exit comes before the window and the counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If ctrl4.Top = triangle12_1.Top And ctrl4.Left = triangle12_1.Left And ctrl4.Name <> "triangle12_1" Then
                                triangle12_1.Enabled = True
                                triangle12_1.Top = triangle12_2.Top
                                triangle12_1.Left = triangle12_2.Left
                                triangle12_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attempt 1 succeeded. Each successful release builds a fresh calculseul instance with
        ' New, and nothing in this handler closes earlier windows.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Every attempt starts Timer2 and sets valide to 1 whenever it opens a calculation
            ' window.
            Timer2.Enabled = True
            valide.Text = 1
            ' Row 1 pairs the anchor's chiffre2d with chiffre1g. operation picks the sign: 1 adds
            ' in the given order, 2 subtracts and 4 divides with the larger value first, and 3
            ' multiplies in random order. Any other value leaves row 1's fields untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value, as compared by >, goes first. On a tie the Else branch runs
                ' and shows the same pair. Example: chiffre2d 7 and chiffre1g 1 give 7 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer. Rnd returns a value in
                ' [0, 1), so Int(Rnd() * 2 + 1) is 1 or 2 with about equal chance, and that
                ' decides which factor is shown first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g 2 against chiffre1d 3 takes the Else branch and shows 3 -
                    ' 2.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Row 2 draws its own random order, independent of row 1's.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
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
            ' Row 3 is filled only when the lower neighbour was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows slashes and its result box is disabled, so only rows
            ' that have numbers can be answered.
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
            ' With neither extra row present the total box is also disabled, which leaves row 1 as
            ' the only answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each active row are prefixed with
            ' nombrechiffre followed by " x". Rows shown as slashes get no prefix.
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
        ' Attempt 2 runs only when attempt 1 found no anchor. The piece snaps 30 pixels left of a
        ' placed piece and faces that piece's g edge, so colours 3 or 4 are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same 10-pixel window, now centred on the anchor's Left minus 30.
                                ' Example: anchor at Top 100, Left 200 and a drop at Top 95, Left
                                ' 175 give −5 and 175 − 170 = 5, so the piece snaps to Top 100,
                                ' Left 170.
                                If triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10 And triangle12_1.Left - (ctrl.Left - 30) <= 10 And triangle12_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g holds the anchor's g number for row 1, paired
                                        ' with chiffre1d. gauche is set to 1 only on this path.
                                        chiffre2g = chiffreg
                                        triangle12_1.Top = ctrl.Top
                                        triangle12_1.Left = ctrl.Left - 30
                                        triangle12_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now looked for on the left, exactly 30 pixels away, through
            ' its d edge with colours 1 or 4. Its number goes into chiffre3d for row 2, paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in attempt 1, a neighbour mismatch re-enables the
                                            ' piece as well as sending it home.
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour for attempt 2, by the same rule as attempt 1: 53 pixels below, h
            ' edge, colours 2 or 4, number into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as attempt 1, applied to the attempt-2 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ctrl4.Top = triangle12_1.Top And ctrl4.Left = triangle12_1.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt 2 window. Row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4h with chiffre1b, all under the operation rules of
            ' attempt 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 2 against chiffre1d 3 takes the Else branch and shows 3 -
                    ' 2.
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
                    mul = Int(Rnd() * 2 + 1)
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
                ' Row 2 appears only when the left-hand neighbour of attempt 2 was found.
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Row 3 appears only when a piece was found 53 pixels below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours blank their rows with slashes exactly as in attempt 1.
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
        ' Attempt 3 runs only after both side attempts failed. The piece goes 53 pixels above a
        ' placed piece and faces that piece's h edge, so colours 2 or 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Adding 53 measures the drop against the slot 53 pixels above the
                                ' anchor. Example: anchor at Top 300, Left 120 and a drop at Top
                                ' 250, Left 126 give 250 − 300 + 53 = 3 and 6, so the piece snaps
                                ' to Top 247, Left 120.
                                If (triangle12_1.Top - ctrl.Top + 53 <= 10 And triangle12_1.Top - ctrl.Top + 53 >= -10) And (triangle12_1.Left - ctrl.Left <= 10 And triangle12_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h is the lower piece's number, and row 1 pairs
                                        ' it with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle12_1.Top = ctrl.Top - 53
                                        triangle12_1.Left = ctrl.Left
                                        triangle12_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour for attempt 3: exactly 30 pixels left, d edge, colours 1 or 4,
            ' number into chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour for attempt 3: exactly 30 pixels right, g edge, colours 3 or 4.
            ' A mismatch sends the piece home and re-enables it, as in the other neighbour checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle12_1.Left + 30 = ctrl3.Left And triangle12_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as the earlier attempts, applied to the attempt-3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ctrl4.Top = triangle12_1.Top And ctrl4.Left = triangle12_1.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt 3 window. Row 1 is chiffre2h with chiffre1b, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4h with chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Row 3 is filled only when trh3 is 1; otherwise the slash block below blanks it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the other two windows.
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
        ' An anchor found in any attempt raises compteurtriangle by one and shows it. Rejected
        ' drops have already left through Exit Sub, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within reach, so the piece goes back to triangle12_2's position. Enabled
        ' was not changed on this path, so it needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_1.Top = triangle12_2.Top
            triangle12_1.Left = triangle12_2.Left
        End If
    End Sub
End Class
