' Handles releasing the piece triangle38_2 on the board in Panel1. A right click swaps it for
' triangle38_3. Any other release tries to snap it right of, left of or below a disabled
' odd-numbered triangle, and disabled is how snapped pieces are marked here. Each attempt reads
' the touching side's colour code through couleur_triangle and its number through chiffrage, both
' fed by the shared couleur1 and chiffre fields. It then looks for further disabled neighbours
' touching the piece's other sides. A colour mismatch, or a slot already held by a disabled
' even-numbered triangle, sends the piece back to triangle38_1's position and ends the handler. On
' success it opens a calculseul window with one operand pair per touching side, chosen by the
' shared operation field, and raises the placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts run in a fixed order: right-of (trg1), then left-of (trg2),
    ''' then below (trg3). Each runs only if the earlier ones did not snap, so a drop that fits two
    ''' of them takes the first. Every search builds the names triangle1_1 to triangle61_5 and, for
    ''' each name, walks all of Panel1.Controls. One search therefore costs about 183 times the
    ''' control count.
    ''' </summary>
    Private Sub triangle38_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_2.MouseUpEvent
        ' Button 2 does not place the piece. It swaps the visible control for triangle38_3 and
        ' leaves every flag, position and counter as it was.
        If e.button = 2 Then
            triangle38_2.Visible = False
            triangle38_3.Visible = True
            triangle38_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button that is not 2 still goes through the
        ' placement logic below.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags record, for each attempt, whether the piece snapped (trg) and whether
        ' its second and third neighbours were found (trd, trh). They must start at zero on every
        ' release because the calculseul filling and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's own sides: 8 for g, 4 for d and 9 for h.
        ' Each touching neighbour side is paired with one of them in the calculseul window.
        chiffre1g = 8
        chiffre1d = 4
        chiffre1h = 9
        ' Attempt 1 places the piece so its g side meets the d side of a placed odd triangle,
        ' which means Left = ctrl.Left + 30 at the same Top.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' Only suffixes 1, 3 and 5 are searched as neighbours. Even suffixes are checked
                ' later, and only for overlap.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is only tried while the piece's Top lies more than one
                        ' triangle1_1 height above socle1's Top. A lower drop skips every
                        ' candidate in this search.
                        If ctrl.Enabled = False And triangle38_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight-letter prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. couleur_triangle then leaves that
                            ' side's colour code in couleur. This runs for every disabled
                            ' candidate, not only the one near the drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is the tolerance box: the vertical offset and the offset from
                            ' ctrl.Left + 30 must both lie within -10 to 10 pixels. Example: ctrl
                            ' at Left 100, Top 200 and a drop at Left 125, Top 207 pass, because
                            ' 125 - 130 = -5 and 207 - 200 = 7. The piece then snaps to Left 130,
                            ' Top 200.
                            If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= -10 And triangle38_2.Left - (ctrl.Left + 30) <= 10 And triangle38_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side is accepted with colour 2 or 4. Code 4 is accepted on
                                ' every side this handler checks.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is fed the same coul name through chiffre and
                                    ' leaves the side's number in chiffred. That number is kept in
                                    ' chiffre2d for the first operand pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. The equality tests for
                                    ' further neighbours and for overlap below depend on this.
                                    triangle38_2.Top = ctrl.Top
                                    triangle38_2.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed under the same
                                    ' Enabled = False test this handler applies to other
                                    ' triangles.
                                    triangle38_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Close enough but wrong colour: the piece goes back to
                                    ' triangle38_1's spot and the handler ends. No window opens
                                    ' and the counter is unchanged.
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour for attempt 1 must sit exactly 30 pixels to the right at the same
        ' Top. No tolerance or socle test applies here.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used because both this piece and the neighbour
                                ' sit on snapped coordinates.
                                If (triangle38_2.Left + 30) = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                    ' The neighbour's g side must carry colour 3 or 4. Any other
                                    ' code undoes the whole placement, even though the first side
                                    ' matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is the neighbour's g-side number. It is paired
                                        ' later with this piece's d number, chiffre1d = 4.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after a snap, so Enabled must be
                                        ' restored as well as the position. Otherwise the piece
                                        ' would stay disabled and count as placed.
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        triangle38_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third neighbour for attempt 1 must sit exactly 53 pixels higher at the same Left.
        ' Its b side must carry colour 1 or 4, and its number chiffre4b pairs with chiffre1h = 9.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle38_2.Top - 53) = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        triangle38_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: if a disabled even-suffix triangle other than this one sits at exactly
        ' the piece's position, the slot is taken. The piece is re-enabled, sent back to
        ' triangle38_1, and the handler ends before any window or counter change. This runs even
        ' when attempt 1 did not snap.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece matching itself, because triangle38_2
                            ' is among the names built by this loop.
                            If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                triangle38_2.Enabled = True
                                triangle38_2.Top = triangle38_1.Top
                                triangle38_2.Left = triangle38_1.Left
                                triangle38_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise window is built only after every neighbour and overlap check has passed.
        ' The sign comes from operation: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
        ' leaves the first pair and signe1 unset.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            ' Show is non-modal, so the handler goes on and fills the boxes of a window that is
            ' already visible.
            calcul.Show()
            If operation = 1 Then
                ' Addition keeps a fixed order, with the neighbour's number first and this piece's
                ' number second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. A tie takes the Else branch, which
                ' shows the same two values. With chiffre2d = 3 and chiffre1g = 8 the window shows
                ' 8 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Example: Rnd = 0.7 gives Int(2.4) = 2, so this piece's own number goes
                ' first.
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
                ' Division also puts the larger number first, so with 9 and 4 the window shows 9 :
                ' 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second pair is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with this piece's d number, using the same ordering rules as the first
            ' pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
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
            ' The third pair comes from the upper neighbour: chiffre4b with this piece's h number,
            ' 9.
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
            ' A side with no neighbour shows "/" in both operand boxes and in its result box, and
            ' that result box is disabled.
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
            ' When only the first pair exists, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present pair gets nombrechiffre & " x" in its two m
            ' labels; for example, nombrechiffre = 3 shows "3 x". Labels of missing pairs are not
            ' set here.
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

        ' Attempt 2 runs only when attempt 1 did not snap. It places the piece so its d side meets
        ' the g side of a placed odd triangle, which means Left = ctrl.Left - 30 at the same Top.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same ±10 pixel box, measured from ctrl.Left - 30.
                                ' A ctrl at Left 100 accepts drops with Left 60 to 80.
                                If triangle38_2.Top - ctrl.Top <= 10 And triangle38_2.Top - ctrl.Top >= -10 And triangle38_2.Left - (ctrl.Left - 30) <= 10 And triangle38_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side of the target must carry colour 3 or 4. Any other
                                    ' code sends the piece back and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_2.Top = ctrl.Top
                                        triangle38_2.Left = ctrl.Left - 30
                                        triangle38_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour for attempt 2 must sit exactly 30 pixels to the left with a d
            ' side of colour 2 or 4. Its number chiffre3d pairs with chiffre1g = 8.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle38_2.Left - 30) = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection follows a snap, so Enabled is
                                            ' restored together with the position.
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour for attempt 2 is the one above, tested as in attempt 1. It
            ' writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle38_2.Top - 53) = ctrl3.Top And triangle38_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap rejection as after attempt 1, now checked against the
            ' attempt 2 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                    triangle38_2.Enabled = True
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    triangle38_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 2: the pairs are chiffre2g with this piece's d number 4,
            ' chiffre3d with its g number 8, and chiffre4b with its h number 9. Each uses the
            ' ordering rules of its operation.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order for multiplication is drawn again for each pair, so the
                    ' three pairs can come out in different orders.
                    Randomize()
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
                ' The total box is set to "/" only when neither extra pair exists for this
                ' attempt.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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

        ' Attempt 3 runs only when neither side placement snapped. It puts the piece directly
        ' below a placed odd triangle, at ctrl.Top + 53 with the same Left, so its h side meets
        ' that triangle's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The box tests Top - ctrl.Top - 53 and Left - ctrl.Left, each
                                ' within ±10. A ctrl at Top 200 accepts drops with Top 243 to 263.
                                If triangle38_2.Top - ctrl.Top - 53 <= 10 And triangle38_2.Top - ctrl.Top - 53 >= -10 And (triangle38_2.Left - ctrl.Left <= 10 And triangle38_2.Left - ctrl.Left >= -10) Then
                                    ' The b side of the triangle above must carry colour 1 or 4.
                                    ' Its number, chiffre2b, pairs later with chiffre1h = 9.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle38_2.Top = ctrl.Top + 53
                                        triangle38_2.Left = ctrl.Left
                                        triangle38_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_2.Top = triangle38_1.Top
                                        triangle38_2.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour for attempt 3 must sit exactly 30 pixels to the left with a d
            ' side of colour 2 or 4. Its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle38_2.Left - 30) = ctrl2.Left And triangle38_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour for attempt 3 must sit exactly 30 pixels to the right with a g
            ' side of colour 3 or 4. Its number is stored in chiffre4g and paired with this
            ' piece's d number, 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle38_2.Left + 30) = ctrl3.Left And triangle38_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_2.Top = triangle38_1.Top
                                            triangle38_2.Left = triangle38_1.Left
                                            triangle38_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap rejection for the attempt 3 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_2.Top = ctrl4.Top And triangle38_2.Left = ctrl4.Left And ctrl4.Name <> "triangle38_2" Then
                                    triangle38_2.Enabled = True
                                    triangle38_2.Top = triangle38_1.Top
                                    triangle38_2.Left = triangle38_1.Left
                                    triangle38_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 3: the pairs are chiffre2b with this piece's h number 9,
            ' chiffre3d with its g number 8, and chiffre4g with its d number 4.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' The total box is set to "/" only when neither the left nor the right neighbour
                ' was found.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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
        ' Reached when nothing snapped and no rejection ended the handler: the piece returns to
        ' triangle38_1's spot. A drop below the socle limit ends here unless it lands exactly on a
        ' disabled even triangle.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_2.Top = triangle38_1.Top
            triangle38_2.Left = triangle38_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be set on a release. The counter therefore rises
        ' by exactly one per successful placement, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
