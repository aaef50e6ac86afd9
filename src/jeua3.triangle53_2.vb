' Handles the release of the draggable triangle piece triangle53_2 on Panel1. On a left-button
' release it tries three placements in fixed priority: 30 pixels right of a placed (disabled)
' odd-suffixed triangle, 30 pixels left of one, or 53 pixels below one. It then looks for exact
' neighbours on the piece's two other sides, testing each contact with couleur_triangle and
' reading its number with chiffrage. A rejected colour, or an overlap with a placed even-suffixed
' piece, sends the piece back to triangle53_1's position. A successful placement opens a
' calculseul window with one to three calculations and raises the placement counter, all through
' fields declared outside this method.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' On the left-button path each placement block runs only when the earlier blocks found no
    ''' anchor. A piece that could anchor on a placed piece to its left therefore never tries the
    ''' other two blocks. Within a block the order is anchor snap, horizontal neighbour, vertical
    ''' neighbour, overlap test, then the window. The neighbour tests compare exact pixel positions,
    ''' so they only work once the snap has aligned the piece. Every Exit Sub happens before any
    ''' window is created and before the counter changes.
    ''' </summary>
    Private Sub triangle53_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_2.MouseUpEvent
        ' The right button swaps this piece for triangle53_3 by visibility. The snapping code below
        ' does not run for triangle53_2.
        If e.button = 2 Then
            triangle53_2.Visible = False
            triangle53_3.Visible = True
            triangle53_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' all the placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags are not local, so they survive between drops and must be cleared first.
        ' If they were not, a neighbour found on an earlier drop would still fill a row of the new
        ' window or raise the counter. trgN marks that block N anchored the piece; trdN and trhN
        ' mark the two extra neighbours found in that block.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's sides, used as the second operand of every
        ' row. chiffre1g pairs with whatever touches it on the left (a neighbour's d value),
        ' chiffre1d with the neighbour on the right (its g value), and chiffre1h with the piece
        ' directly above (its b value).
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 1
        ' Candidate names are built as triangle followed by 1 to 61, an underscore and 1, 3 or 5.
        ' Only odd-suffixed pieces can serve as anchors or neighbours here, and triangle53_2 can
        ' never match itself. Each name costs a full pass over Panel1.Controls, so one search is
        ' 183 names times the control count.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one that is already placed. The second test allows
                        ' a snap only while the dropped piece's Top is above socle1.Top minus
                        ' triangle1_1.Height. For example, with socle1.Top = 500 and a height of
                        ' 53, the piece must have Top below 447.
                        If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the numeric suffix, so triangle12_3 gives coul12_3d. The trailing
                            ' letter picks the candidate's side that would face the dropped piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 holding that name, and
                            ' couleur is tested only afterwards. The call runs for every placed
                            ' candidate, including ones too far away to be snapped to.
                            couleur_triangle()
                            ' Snap window: both differences must lie within ±10 pixels of the spot
                            ' 30 pixels right of the candidate. With a candidate at Left 200, Top
                            ' 100 the target is 230,100. A drop at 237,95 differs by 7 and -5 and
                            ' snaps; a drop at 242,100 differs by 12 and does not.
                            If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left + 30) <= 10 And triangle53_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only couleur 1 or 4. Any other value, once the
                                ' piece is inside the snap window, ends the whole drop instead of
                                ' moving on to other candidates.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same name used
                                    ' for couleur1. Its chiffred value becomes chiffre2d, the
                                    ' first operand of the window's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the target before the
                                    ' neighbour scans, because those scans test for exact
                                    ' equality. Disabling it marks it as placed, which is the same
                                    ' state the scans look for in other pieces.
                                    triangle53_2.Top = ctrl.Top
                                    triangle53_2.Left = ctrl.Left + 30
                                    triangle53_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece goes back to triangle53_1's
                                    ' position, which this handler uses as the piece's home slot.
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour, checked only after an anchor because it compares exact
        ' coordinates. A placed odd-suffixed piece whose Left is exactly 30 more than this
        ' piece's, at the same Top, touches this piece's d side. Its g side is the one whose
        ' colour is tested.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    ' The same name-then-scan lookup as the anchor search, but with no height
                    ' guard, because the piece is already aligned.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_2.Left + 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                    ' A g side fits only with couleur 3 or 4. For example, a
                                    ' neighbour whose couleur works out to 1 here undoes the
                                    ' placement even though the anchor matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of the second row,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the snap also needs Enabled set back to True,
                                        ' because the anchor step disabled the piece.
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Vertical neighbour: a placed piece exactly 53 pixels above, at the same Left, faces this
        ' piece with its b side. For example, this piece at Top 153 matches a neighbour at Top
        ' 100.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                    ' A b side accepts any couleur from 1 to 4; only a value
                                    ' outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row against chiffre1h. Blocks
                                        ' 1 and 2 both write this same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test over even-suffixed names (_2, _4, _6), which the anchor and neighbour scans
        ' never visit. A placed one at exactly the same Top and Left would share the slot, so the
        ' drop is undone. The test runs even without an anchor, so an unsnapped drop landing
        ' exactly on a placed even piece is also sent back.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle53_2 is excluded by name because after a snap it is itself
                            ' disabled and would always match its own position.
                            If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_2") Then
                                triangle53_2.Enabled = True
                                triangle53_2.Top = triangle53_1.Top
                                triangle53_2.Left = triangle53_1.Left
                                triangle53_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Calculation window for block 1. A new calculseul form is created and shown for each
        ' successful drop. Its first row always holds chiffre2d against chiffre1g, because the
        ' anchor lies on this piece's left.
        If trg1 = 1 Then
            Dim calculdroit As New calculseul
            calculdroit.Show()
            ' operation picks the sign: 1 is +, 2 is -, 3 is x, 4 is :. Any other value leaves
            ' chiffre1, chiffre2 and signe1 as calculseul supplies them.
            If operation = 1 Then
                calculdroit.chiffre1.Text = chiffre2d
                calculdroit.chiffre2.Text = chiffre1g
                calculdroit.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the operand that compares greater goes first, and on a tie
                    ' chiffre1g leads. For example, chiffre2d = 3 and chiffre1g = 4 fails 3 > 4,
                    ' so the row reads 4 - 3.
                    If chiffre2d > chiffre1g Then
                        calculdroit.chiffre1.Text = chiffre2d
                        calculdroit.chiffre2.Text = chiffre1g
                    Else
                        calculdroit.chiffre1.Text = chiffre1g
                        calculdroit.chiffre2.Text = chiffre2d
                    End If
                    calculdroit.signe1.Text = "-"

                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. The order of the two factors is therefore picked at
                        ' random. Randomize reseeds before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdroit.chiffre1.Text = chiffre2d
                            calculdroit.chiffre2.Text = chiffre1g
                        Else
                            calculdroit.chiffre1.Text = chiffre1g
                            calculdroit.chiffre2.Text = chiffre2d
                        End If
                        calculdroit.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division orders its operands the same way as subtraction, with the
                            ' greater one first as the dividend.
                            If chiffre2d > chiffre1g Then
                                calculdroit.chiffre1.Text = chiffre2d
                                calculdroit.chiffre2.Text = chiffre1g
                            Else
                                calculdroit.chiffre1.Text = chiffre1g
                                calculdroit.chiffre2.Text = chiffre2d
                            End If
                            calculdroit.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Second row, filled only when the right-hand neighbour was found: chiffre3g against
            ' chiffre1d, under the same four operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre3.Text = chiffre3g
                    calculdroit.chiffre4.Text = chiffre1d
                    calculdroit.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculdroit.chiffre3.Text = chiffre3g
                            calculdroit.chiffre4.Text = chiffre1d
                        Else
                            calculdroit.chiffre3.Text = chiffre1d
                            calculdroit.chiffre4.Text = chiffre3g
                        End If
                        calculdroit.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculdroit.chiffre3.Text = chiffre3g
                                calculdroit.chiffre4.Text = chiffre1d
                            Else
                                calculdroit.chiffre3.Text = chiffre1d
                                calculdroit.chiffre4.Text = chiffre3g
                            End If
                            calculdroit.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculdroit.chiffre3.Text = chiffre3g
                                    calculdroit.chiffre4.Text = chiffre1d
                                Else
                                    calculdroit.chiffre3.Text = chiffre1d
                                    calculdroit.chiffre4.Text = chiffre3g
                                End If
                                calculdroit.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Third row, filled only when the piece above was found: chiffre4b against chiffre1h,
            ' under the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdroit.chiffre5.Text = chiffre4b
                    calculdroit.chiffre6.Text = chiffre1h
                    calculdroit.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdroit.chiffre5.Text = chiffre4b
                            calculdroit.chiffre6.Text = chiffre1h
                        Else
                            calculdroit.chiffre5.Text = chiffre1h
                            calculdroit.chiffre6.Text = chiffre4b
                        End If
                        calculdroit.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculdroit.chiffre5.Text = chiffre4b
                                calculdroit.chiffre6.Text = chiffre1h
                            Else
                                calculdroit.chiffre5.Text = chiffre1h
                                calculdroit.chiffre6.Text = chiffre4b
                            End If
                            calculdroit.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculdroit.chiffre5.Text = chiffre4b
                                    calculdroit.chiffre6.Text = chiffre1h
                                Else
                                    calculdroit.chiffre5.Text = chiffre1h
                                    calculdroit.chiffre6.Text = chiffre4b
                                End If
                                calculdroit.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour gets / in both operands and its result, and its result
            ' control is disabled.
            If trd1 = 0 Then
                calculdroit.chiffre3.Text = "/"
                calculdroit.chiffre4.Text = "/"
                calculdroit.resultat2.Text = "/"
                calculdroit.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculdroit.chiffre5.Text = "/"
                calculdroit.chiffre6.Text = "/"
                calculdroit.resultat3.Text = "/"
                calculdroit.resultat3.Enabled = False
            End If
            ' When only the first row is in use, total is also set to / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculdroit.total.Text = "/"
                calculdroit.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row gets prefix labels built from
            ' nombrechiffre; for example, nombrechiffre = 3 makes them read "3 x". The labels of
            ' rows holding / are left unchanged.
            If chiffremultiple = 1 Then
                calculdroit.m1.Text = nombrechiffre & " x"
                calculdroit.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroit.m3.Text = nombrechiffre & " x"
                    calculdroit.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculdroit.m5.Text = nombrechiffre & " x"
                    calculdroit.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when no anchor was found on the left. Here the dropped
        ' piece may sit 30 pixels left of a placed piece, so its own d side touches that piece's g
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height guard as the first attempt; placed candidates below
                            ' that line are ignored.
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, now around ctrl.Left - 30. With a candidate
                                ' at 200,100 the target is 170,100, and a drop at 162,108 differs
                                ' by -8 and 8 and snaps.
                                If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left - 30) <= 10 And triangle53_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts only couleur 3 or 4, as in block 1's
                                    ' right-hand check. A mismatch sends the piece home and ends
                                    ' the drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_2.Top = ctrl.Top
                                        triangle53_2.Left = ctrl.Left - 30
                                        triangle53_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour for this placement: a placed piece exactly 30 pixels left at the
            ' same Top, tested on its d side with couleur 1 or 4. Its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works here only because the snap just set
                                    ' Left to ctrl.Left - 30 of the anchor.
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Piece above, checked exactly as in block 1; a match writes chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test as after block 1, repeated so that a block-2 snap onto an
            ' occupied even slot is undone.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_2") Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for block 2. Its rows are chiffre2g against chiffre1d, chiffre3d against
            ' chiffre1g, and chiffre4b against chiffre1h, because here the anchor lies on the
            ' right.
            If trg2 = 1 Then
                Dim calculgauche As New calculseul
                calculgauche.Show()
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculgauche.chiffre1.Text = chiffre2g
                            calculgauche.chiffre2.Text = chiffre1d
                        Else
                            calculgauche.chiffre1.Text = chiffre1d
                            calculgauche.chiffre2.Text = chiffre2g
                        End If
                        calculgauche.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculgauche.chiffre1.Text = chiffre2g
                                calculgauche.chiffre2.Text = chiffre1d
                            Else
                                calculgauche.chiffre1.Text = chiffre1d
                                calculgauche.chiffre2.Text = chiffre2g
                            End If
                            calculgauche.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculgauche.chiffre1.Text = chiffre2g
                                    calculgauche.chiffre2.Text = chiffre1d
                                Else
                                    calculgauche.chiffre1.Text = chiffre1d
                                    calculgauche.chiffre2.Text = chiffre2g
                                End If
                                calculgauche.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Second row, from the left-hand neighbour. Here chiffre1g is the second operand,
                ' unlike block 1, where it belongs to the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculgauche.chiffre3.Text = chiffre3d
                                calculgauche.chiffre4.Text = chiffre1g
                            Else
                                calculgauche.chiffre3.Text = chiffre1g
                                calculgauche.chiffre4.Text = chiffre3d
                            End If
                            calculgauche.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculgauche.chiffre3.Text = chiffre3d
                                    calculgauche.chiffre4.Text = chiffre1g
                                Else
                                    calculgauche.chiffre3.Text = chiffre1g
                                    calculgauche.chiffre4.Text = chiffre3d
                                End If
                                calculgauche.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculgauche.chiffre3.Text = chiffre3d
                                        calculgauche.chiffre4.Text = chiffre1g
                                    Else
                                        calculgauche.chiffre3.Text = chiffre1g
                                        calculgauche.chiffre4.Text = chiffre3d
                                    End If
                                    calculgauche.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Third row, the piece above, identical to block 1's third row except that it is
                ' guarded by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                        calculgauche.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculgauche.chiffre5.Text = chiffre4b
                                calculgauche.chiffre6.Text = chiffre1h
                            Else
                                calculgauche.chiffre5.Text = chiffre1h
                                calculgauche.chiffre6.Text = chiffre4b
                            End If
                            calculgauche.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculgauche.chiffre5.Text = chiffre4b
                                    calculgauche.chiffre6.Text = chiffre1h
                                Else
                                    calculgauche.chiffre5.Text = chiffre1h
                                    calculgauche.chiffre6.Text = chiffre4b
                                End If
                                calculgauche.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculgauche.chiffre5.Text = chiffre4b
                                        calculgauche.chiffre6.Text = chiffre1h
                                    Else
                                        calculgauche.chiffre5.Text = chiffre1h
                                        calculgauche.chiffre6.Text = chiffre4b
                                    End If
                                    calculgauche.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows and total are blanked as in block 1, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither horizontal anchor worked. Here the piece may
        ' hang 53 pixels below a placed piece, so its h side touches that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The ±10 window is around ctrl.Top + 53 and ctrl.Left. With a
                                ' candidate at 200,100 the target is 200,153, and a drop at
                                ' 205,160 differs by 5 and 7 and snaps to 200,153.
                                If triangle53_2.Top - ctrl.Top - 53 <= 10 And triangle53_2.Top - ctrl.Top - 53 >= -10 And triangle53_2.Left - ctrl.Left <= 10 And triangle53_2.Left - ctrl.Left >= -10 Then
                                    ' Any couleur from 1 to 4 on a b side is accepted, as in the
                                    ' vertical neighbour checks of the other blocks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle53_2.Top = ctrl.Top + 53
                                        triangle53_2.Left = ctrl.Left
                                        triangle53_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the hanging piece: exactly 30 pixels left at the same Top, d
            ' side, couleur 1 or 4. It is stored in chiffre3d with the flag trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour: exactly 30 pixels right at the same Top, g side, couleur 3 or
            ' 4, stored in chiffre4g. Because the vertical contact is already the anchor, this
            ' block's third row is horizontal.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_2.Left + 30 = ctrl3.Left And triangle53_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test again, so that a block-3 snap onto an occupied even slot is undone.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_2") Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for block 3. Its rows are chiffre2b against chiffre1h, chiffre3d against
            ' chiffre1g, and chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim calculhaut As New calculseul
                calculhaut.Show()
                ' The first row pairs the anchor's b number with this piece's h number, using the
                ' same sign and ordering rules.
                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2b
                    calculhaut.chiffre2.Text = chiffre1h
                    calculhaut.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculhaut.chiffre1.Text = chiffre2b
                            calculhaut.chiffre2.Text = chiffre1h
                        Else
                            calculhaut.chiffre1.Text = chiffre1h
                            calculhaut.chiffre2.Text = chiffre2b
                        End If
                        calculhaut.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculhaut.chiffre1.Text = chiffre2b
                                calculhaut.chiffre2.Text = chiffre1h
                            Else
                                calculhaut.chiffre1.Text = chiffre1h
                                calculhaut.chiffre2.Text = chiffre2b
                            End If
                            calculhaut.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculhaut.chiffre1.Text = chiffre2b
                                    calculhaut.chiffre2.Text = chiffre1h
                                Else
                                    calculhaut.chiffre1.Text = chiffre1h
                                    calculhaut.chiffre2.Text = chiffre2b
                                End If
                                calculhaut.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Second row from the left-hand neighbour, ordered the same way as block 2's
                ' second row.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculhaut.chiffre3.Text = chiffre3d
                                calculhaut.chiffre4.Text = chiffre1g
                            Else
                                calculhaut.chiffre3.Text = chiffre1g
                                calculhaut.chiffre4.Text = chiffre3d
                            End If
                            calculhaut.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculhaut.chiffre3.Text = chiffre3d
                                    calculhaut.chiffre4.Text = chiffre1g
                                Else
                                    calculhaut.chiffre3.Text = chiffre1g
                                    calculhaut.chiffre4.Text = chiffre3d
                                End If
                                calculhaut.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculhaut.chiffre3.Text = chiffre3d
                                        calculhaut.chiffre4.Text = chiffre1g
                                    Else
                                        calculhaut.chiffre3.Text = chiffre1g
                                        calculhaut.chiffre4.Text = chiffre3d
                                    End If
                                    calculhaut.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Third row from the right-hand neighbour: chiffre4g against chiffre1d. For
                ' example, with operation 2 and chiffre4g = 5, the row reads 5 - 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4g
                        calculhaut.chiffre6.Text = chiffre1d
                        calculhaut.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculhaut.chiffre5.Text = chiffre4g
                                calculhaut.chiffre6.Text = chiffre1d
                            Else
                                calculhaut.chiffre5.Text = chiffre1d
                                calculhaut.chiffre6.Text = chiffre4g
                            End If
                            calculhaut.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculhaut.chiffre5.Text = chiffre4g
                                    calculhaut.chiffre6.Text = chiffre1d
                                Else
                                    calculhaut.chiffre5.Text = chiffre1d
                                    calculhaut.chiffre6.Text = chiffre4g
                                End If
                                calculhaut.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculhaut.chiffre5.Text = chiffre4g
                                        calculhaut.chiffre6.Text = chiffre1d
                                    Else
                                        calculhaut.chiffre5.Text = chiffre1d
                                        calculhaut.chiffre6.Text = chiffre4g
                                    End If
                                    calculhaut.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows and total are blanked as in the other blocks, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"
                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If
                ' The prefix labels follow the same rule, applying to row 1 always and to rows 2
                ' and 3 only when they were filled.
                If chiffremultiple = 1 Then
                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor in any block: the piece returns to triangle53_1's position. On this path it
        ' was never disabled, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_2.Top = triangle53_1.Top
            triangle53_2.Left = triangle53_1.Left
        End If
        ' compteurtriangle goes up by one for each drop that anchored in any block, and compteur
        ' shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
