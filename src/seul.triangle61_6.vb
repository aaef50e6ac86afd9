' Handles the release of a moved triangle piece on Panel1. It tries to snap the piece beside or
' below an already placed odd-numbered piece and checks the colour codes of the sides that touch.
' When the piece fits, it opens a calculseul window filled with arithmetic pairs built from the
' touching side numbers. Three placements are tried in order: to the right of a neighbour, to its
' left, then below it. Each is tried only if the previous one did not attach, and each then looks
' for two more neighbours at exact offsets of 30 pixels sideways and 53 pixels vertically. All
' intermediate results pass through form-level fields: couleur1 is set before couleur_triangle and
' couleur is read after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreb
' is read after it.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The input is the piece's current Top and Left, the point where it was released. The handler
    ''' reports its outcome through four things: the piece's position and Enabled state, the nine
    ''' trg/trd/trh flags, the calculseul window and the compteur label. Throughout, a control with
    ''' Enabled = False counts as a placed piece. Only such controls are considered as neighbours,
    ''' and a successful snap disables this piece as well.
    ''' </summary>
    Private Sub triangle61_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_6.MouseUpEvent
        ' Right-click swaps this piece for triangle61_1, and the drop handling below does not run.
        If e.button = 2 Then triangle61_6.Visible = False : triangle61_1.Visible = True : triangle61_1.BringToFront() : Exit Sub
        ' Only the left button clears the drag flag; any button other than 2 still runs the
        ' placement logic below.
        If e.button = 1 Then _mouseDown = False
        ' None of these flags is a local, so all nine are cleared on every release. A value of 1
        ' left over from an earlier drop would skip the first placement path or add rows to the
        ' calculation window.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's three side numbers. chiffre1g is paired with the d-suffixed
        ' number of a neighbour on the left, chiffre1d with the g-suffixed number of a neighbour
        ' on the right, and chiffre1h with the b-suffixed number of a piece directly above.
        chiffre1g = 1 : chiffre1d = 5 : chiffre1h = 6
        'couche gauche
        For a = 1 To 61
            ' First path: looks for a placed odd-numbered piece (suffix _1, _3 or _5, indexes 1 to
            ' 61) that this piece was dropped just to the right of. The piece's Left must be near
            ' that piece's Left plus 30, and its Top near that piece's Top.
            For b = 1 To 5 Step +2
                ' For example, a = 12 and b = 3 build the name "triangle12_3".
                triangle = "triangle" & a & "_" & b
                ' For each of the 61 x 3 = 183 names, every control on Panel1 is scanned, and only
                ' the one whose Name matches is examined further.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces count, and only while the dropped piece is higher
                        ' than socle1's Top minus one piece height. A drop at or below that line
                        ' never attaches here and falls through to the later paths and finally
                        ' back to triangle61_1's position.
                        If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives "coul12_3d". The length 12 only
                            ' has to cover the longest suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed piece before the distance
                            ' test, but couleur is only read inside that test, immediately after
                            ' being set for the same piece.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way on both axes, inclusive. A drop
                            ' at Left = ctrl.Left + 38 and Top = ctrl.Top - 10 matches; one at
                            ' ctrl.Left + 41 does not.
                            If (triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10) And (triangle61_6.Left - (ctrl.Left + 30) <= 10 And triangle61_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Any couleur from 1 to 4 accepts this side. Any other value
                                ' rejects the drop, puts the piece back at triangle61_1's position
                                ' and leaves the handler without trying the other two paths.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and the number for this side
                                    ' is read from chiffred right after the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exactly (ctrl.Top, ctrl.Left + 30) matters
                                    ' because the neighbour searches below use exact equality and
                                    ' would miss a piece left a few pixels off the grid.
                                    triangle61_6.Top = ctrl.Top
                                    triangle61_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. That makes it a
                                    ' neighbour candidate for later drops, and it is also why the
                                    ' overlap check further down has to exclude this control by
                                    ' name.
                                    triangle61_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejecting here does not touch Enabled. The later neighbour
                                    ' rejections set Enabled back to True because by then a snap
                                    ' has already disabled the piece.
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first path: a placed odd piece exactly 30 pixels to the right
        ' of the snapped piece, at the same Top.
        If trg1 = 1 Then
            'couche droite
            For c = 1 To 61
                For d = 1 To 5 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the g-suffixed colour is looked up, because the
                                ' touching side of a piece on the right is its g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because of the snap above. For
                                ' example, a piece at Left 120 and Top 200 needs ctrl2.Left = 150
                                ' and ctrl2.Top = 200.
                                If triangle61_6.Left + 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                    ' Only colours 2 and 4 accept a g side, matching the rule for
                                    ' g sides in the other two paths.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the calculation,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour mismatch with any extra neighbour rejects the
                                        ' whole drop even though the first neighbour matched.
                                        ' Position and Enabled are restored, and the counter at
                                        ' the end is never reached.
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'milieu haut
        If trg1 = 1 Then
            ' Third neighbour: a placed odd piece whose Top is exactly 53 pixels above this piece
            ' at the same Left. For example, a piece at Top 200 needs ctrl3.Top = 147.
            For f = 1 To 61
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                    ' A b side is accepted only for colours 3 and 4; the number
                                    ' goes to the third row through chiffre4b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'enabled=true
        For h = 1 To 61
            ' Overlap guard, run whether or not the first path attached: if a placed even-numbered
            ' piece (_2, _4 or _6) is at exactly the same Top and Left, the drop is undone.
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this piece is itself _6. Once it has
                            ' been snapped and disabled, it would otherwise match itself and every
                            ' drop would be rejected.
                            If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                triangle61_6.Enabled = True
                                triangle61_6.Top = triangle61_1.Top
                                triangle61_6.Left = triangle61_1.Left
                                triangle61_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise window is built only after all the neighbour and overlap checks have
        ' passed. Timer2 is started and valide is set to "1" each time a window opens.
        If trg1 = 1 Then
            ' A new calculseul instance is created for every accepted drop and is shown before its
            ' labels are filled.
            Dim calcul As New calculseul
            calcul.Show() : Timer2.Enabled = True : valide.Text = "1"
            ' The operation value selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For
            ' addition, the neighbour's number is always written first.
            If operation = 1 Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g : calcul.signe1.Text = "+"
            If operation = 2 Then
                ' For subtraction the larger value is written first, so chiffre2d = 3 and
                ' chiffre1g = 1 give 3 - 1. When the two are equal, the Else branch puts chiffre1g
                ' first, which shows the same digits.
                If chiffre2d > chiffre1g Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = "-"
            End If
            If operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. A
                ' result of 1 puts the neighbour's number first; 2 puts this piece's number first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = "x"
            End If

            If operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only if the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same four rules.
            If trd1 = 1 Then
                If operation = 1 Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d : calcul.signe2.Text = "+"
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = "x"
                End If

                If operation = 4 Then
                    If chiffre3g > chiffre1d Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only if the piece above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h : calcul.signe3.Text = "+"
                If operation = 2 Then
                    If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = "x"
                End If

                If operation = 4 Then
                    If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in every box and its result box is disabled, so
            ' the window always has three rows.
            If trd1 = 0 Then calcul.chiffre3.Text = "/" : calcul.chiffre4.Text = "/" : calcul.resultat2.Text = "/" : calcul.resultat2.Enabled = False
            If trh1 = 0 Then calcul.chiffre5.Text = "/" : calcul.chiffre6.Text = "/" : calcul.resultat3.Text = "/" : calcul.resultat3.Enabled = False
            ' total is disabled only when the first row is the only one, for example when a piece
            ' touches just the neighbour on its left.
            If trd1 = 0 And trh1 = 0 Then calcul.total.Text = "/" : calcul.total.Enabled = False
            ' When chiffremultiple is 1, each filled operand gets a label made of nombrechiffre
            ' followed by " x". Rows shown as "/" leave their m labels untouched.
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
        ' Second path, tried only when the first did not attach: the piece must be within 10
        ' pixels of the slot to the left of a placed odd piece, at that piece's Left minus 30.
        If trg1 = 0 Then
            'couche gauche
            For a = 1 To 61
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The touching side is the placed piece's g side, so couleur is
                                ' looked up with the g suffix and must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10) And (triangle61_6.Left - (ctrl.Left - 30) <= 10 And triangle61_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_6.Top = ctrl.Top
                                        ' This snaps exactly 30 pixels left of the neighbour so
                                        ' that the exact-offset searches below can find the other
                                        ' pieces.
                                        triangle61_6.Left = ctrl.Left - 30
                                        triangle61_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'couche droite
            If trg2 = 1 Then
                ' On this path the second neighbour is exactly 30 pixels to the left. Any couleur
                ' from 1 to 4 accepts its d side, and its number, chiffre3d, is paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'milieu haut
            If trg2 = 1 Then
                ' The neighbour above uses the same test as in the first path, 53 pixels up at the
                ' same Left with colour 3 or 4, and sets trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'enabled=true
            For h = 1 To 61
                ' The overlap guard is repeated here because the earlier guard ran before this
                ' path moved the piece onto the grid.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row pairing for this path: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show() : Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then calcul.chiffre1.Text = chiffre2g : calcul.chiffre2.Text = chiffre1d : calcul.signe1.Text = "+"
                If operation = 2 Then
                    ' For example, chiffre2g = 2 and chiffre1d = 5 give 5 - 2, because the larger
                    ' value is written first.
                    If chiffre2g > chiffre1d Then calcul.chiffre1.Text = chiffre2g : calcul.chiffre2.Text = chiffre1d Else calcul.chiffre1.Text = chiffre1d : calcul.chiffre2.Text = chiffre2g
                    calcul.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then calcul.chiffre1.Text = chiffre2g : calcul.chiffre2.Text = chiffre1d Else calcul.chiffre1.Text = chiffre1d : calcul.chiffre2.Text = chiffre2g
                    calcul.signe1.Text = "x"
                End If

                If operation = 4 Then
                    If chiffre2g > chiffre1d Then calcul.chiffre1.Text = chiffre2g : calcul.chiffre2.Text = chiffre1d Else calcul.chiffre1.Text = chiffre1d : calcul.chiffre2.Text = chiffre2g
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g : calcul.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = "x"
                    End If

                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h : calcul.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                        calcul.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                        calcul.signe3.Text = "x"
                    End If

                    If operation = 4 Then
                        If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours are shown as "/" and disabled, in the same way as in the
                ' first path.
                If trd2 = 0 Then calcul.chiffre3.Text = "/" : calcul.chiffre4.Text = "/" : calcul.resultat2.Text = "/" : calcul.resultat2.Enabled = False
                If trh2 = 0 Then calcul.chiffre5.Text = "/" : calcul.chiffre6.Text = "/" : calcul.resultat3.Text = "/" : calcul.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then calcul.total.Text = "/" : calcul.total.Enabled = False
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
        ' Third path, only when neither side placement attached: the piece must be dropped about
        ' 53 pixels below a placed odd piece, at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            'couche gauche
            For a = 1 To 61
                For b = 1 To 5 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The test subtracts 53 from the Top difference before applying
                                ' the 10-pixel tolerance. A piece 58 pixels below still matches
                                ' (58 - 53 = 5); one 64 pixels below does not.
                                If (triangle61_6.Top - ctrl.Top - 53 <= 10 And triangle61_6.Top - ctrl.Top - 53 >= -10) And (triangle61_6.Left - ctrl.Left <= 10 And triangle61_6.Left - ctrl.Left >= -10) Then
                                    ' The touching side is the upper piece's b side, accepted for
                                    ' colours 3 and 4 as in the other paths.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 below, which the side
                                        ' searches then test with equality.
                                        triangle61_6.Top = ctrl.Top + 53
                                        triangle61_6.Left = ctrl.Left
                                        triangle61_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'couche droite
            If trg3 = 1 Then
                ' The side neighbour is exactly 30 pixels to the left. Any couleur from 1 to 4
                ' accepts its d side, and chiffre3d is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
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
                'couche gauche
                For f = 1 To 61
                    For g = 1 To 5 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This search looks exactly 30 pixels to the right, so it
                                    ' finds the right-hand neighbour. The g colour must be 2 or 4,
                                    ' and chiffre4g goes into row 3.
                                    If triangle61_6.Left + 30 = ctrl3.Left And triangle61_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'enabled=true
            For h = 1 To 61
                ' The overlap guard runs again after this path's snap, for the same reason as in
                ' the second path.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show() : Timer2.Enabled = True : valide.Text = "1"
                ' Row pairing for this path: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d
                ' with chiffre1g, and row 3 is chiffre4g with chiffre1d.
                If operation = 1 Then calcul.chiffre1.Text = chiffre2b : calcul.chiffre2.Text = chiffre1h : calcul.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2b > chiffre1h Then calcul.chiffre1.Text = chiffre2b : calcul.chiffre2.Text = chiffre1h Else calcul.chiffre1.Text = chiffre1h : calcul.chiffre2.Text = chiffre2b
                    calcul.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then calcul.chiffre1.Text = chiffre2b : calcul.chiffre2.Text = chiffre1h Else calcul.chiffre1.Text = chiffre1h : calcul.chiffre2.Text = chiffre2b
                    calcul.signe1.Text = "x"
                End If

                If operation = 4 Then
                    If chiffre2b > chiffre1h Then calcul.chiffre1.Text = chiffre2b : calcul.chiffre2.Text = chiffre1h Else calcul.chiffre1.Text = chiffre1h : calcul.chiffre2.Text = chiffre2b
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g : calcul.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = "x"
                    End If

                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then calcul.chiffre3.Text = chiffre3d : calcul.chiffre4.Text = chiffre1g Else calcul.chiffre3.Text = chiffre1g : calcul.chiffre4.Text = chiffre3d
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    ' The third row here comes from the right-hand neighbour, not from a piece
                    ' above as in the other two paths.
                    If operation = 1 Then calcul.chiffre5.Text = chiffre4g : calcul.chiffre6.Text = chiffre1d : calcul.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4g > chiffre1d Then calcul.chiffre5.Text = chiffre4g : calcul.chiffre6.Text = chiffre1d Else calcul.chiffre5.Text = chiffre1d : calcul.chiffre6.Text = chiffre4g
                        calcul.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then calcul.chiffre5.Text = chiffre4g : calcul.chiffre6.Text = chiffre1d Else calcul.chiffre5.Text = chiffre1d : calcul.chiffre6.Text = chiffre4g
                        calcul.signe3.Text = "x"
                    End If

                    If operation = 4 Then
                        If chiffre4g > chiffre1d Then calcul.chiffre5.Text = chiffre4g : calcul.chiffre6.Text = chiffre1d Else calcul.chiffre5.Text = chiffre1d : calcul.chiffre6.Text = chiffre4g
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows become "/" and their boxes are disabled, as before.
                If trd3 = 0 Then calcul.chiffre3.Text = "/" : calcul.chiffre4.Text = "/" : calcul.resultat2.Text = "/" : calcul.resultat2.Enabled = False
                If trh3 = 0 Then calcul.chiffre5.Text = "/" : calcul.chiffre6.Text = "/" : calcul.resultat3.Text = "/" : calcul.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then calcul.total.Text = "/" : calcul.total.Enabled = False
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
        ' When no path attached, the piece goes back to triangle61_1's position. It is still
        ' enabled because only a snap disables it, and every snap also sets one of these flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle61_6.Top = triangle61_1.Top : triangle61_6.Left = triangle61_1.Left
        ' At most one path can set its flag per release, because each later path requires the
        ' earlier flags to be 0. The counter therefore rises by one per accepted drop, and
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
