' Handles the release of the draggable piece triangle44_4 on Panel1: a right click swaps it for
' triangle44_5, and a left drop tries to attach it to a placed triangle. Three anchors are tried
' in order: a piece to its left, a piece to its right, then a piece above. Each success snaps the
' piece, checks its two other sides by exact position and vetoes overlap with placed even-numbered
' triangles. Valid drops open a calculseul sheet pairing facing values and bump the counter.
' Rejections return the piece to triangle44_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gets its result from form state alone. couleur_triangle reads couleur1 and sets couleur, and
    ''' chiffrage reads chiffre and fills chiffred, chiffreg or chiffreb. Each call below therefore
    ''' assigns its input string just before calling. Disabled controls count as already placed,
    ''' which is why a successful snap also disables triangle44_4.
    ''' </summary>
    Private Sub triangle44_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_4.MouseUpEvent
        ' A right-button release only swaps this piece for triangle44_5 and exits, so no placement
        ' check or counter change happens on that path.
        If e.button = 2 Then
            triangle44_4.Visible = False
            triangle44_5.Visible = True
            triangle44_5.BringToFront()
            Exit Sub
        End If
        ' Any other button still runs the placement logic below, but only button 1 clears the drag
        ' flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine side flags start at zero on every drop. The sheet-building and counter code at
        ' the end decides purely from them, so leftovers from an earlier drop would fill rows for
        ' neighbours that are not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values carried by this piece on its g, d and h sides. Each is paired with the
        ' facing value read from a neighbouring triangle when the calculation sheet is filled.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 6
        ' First attempt: anchor to a placed triangle on the left. The name pattern visits
        ' triangle1_1, triangle1_3 and triangle1_5 up to triangle61_5, so only odd-numbered
        ' triangles can serve as anchors.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Anchoring is only considered while the piece's Top lies above socle1.Top
                        ' minus one triangle height. A drop lower than that falls through to the
                        ' final reset.
                        If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 becomes coul12_3d, the key for that triangle's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Matches within 10 pixels either way of a spot 30 pixels right of the
                            ' anchor at the same Top. For an anchor at Left 100 and Top 200, a
                            ' drop at Left 137 and Top 195 gives differences 7 and -5 and matches.
                            ' A drop at Left 141 gives 11 and does not.
                            If triangle44_4.Top - ctrl.Top <= 10 And triangle44_4.Top - ctrl.Top >= -10 And (triangle44_4.Left - (ctrl.Left + 30) <= 10 And triangle44_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 2 and 4 on the anchor's d side accept this
                                ' piece. Any other code on a triangle within tolerance rejects the
                                ' drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' scans below use strict equality instead of a tolerance.
                                    triangle44_4.Top = ctrl.Top
                                    triangle44_4.Left = ctrl.Left + 30
                                    triangle44_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection returns the piece to the position held by
                                    ' triangle44_1 and skips every later step, including the
                                    ' counter.
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After anchoring on the left, look for a placed triangle exactly one step (30 px) to the
        ' right. Its g side then faces this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact comparison is reliable here because Top and Left were just
                                ' copied from the anchor plus a fixed 30.
                                If triangle44_4.Left + 30 = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then

                                    ' Codes 1 to 4 are all accepted on a g side. Any other code
                                    ' sends the piece back, re-enabled so it can be dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        triangle44_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side: a placed triangle exactly 53 pixels above at the same Left. Its b side faces
        ' this piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' 53 is the vertical step between rows used throughout. It matches
                                ' the offset the third attempt uses when snapping below an anchor.
                                If triangle44_4.Top - 53 = ctrl3.Top And triangle44_4.Left = ctrl3.Left Then

                                    ' A b side must carry code 1 or 4. Anything else undoes the
                                    ' placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        triangle44_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap veto. If any placed even-numbered triangle already sits at exactly this
        ' position, the drop is undone. This check runs even when no anchor matched.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle44_4 is itself in the even-numbered range, so the name test
                            ' keeps the piece from vetoing itself.
                            If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                triangle44_4.Enabled = True
                                triangle44_4.Top = triangle44_1.Top
                                triangle44_4.Left = triangle44_1.Left
                                triangle44_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful first-attempt drop opens a fresh calculseul sheet. Row 1 pairs the anchor's
        ' d value with this piece's g value, and rows 2 and 3 are filled only for the neighbours
        ' found.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the operator: 1 add, 2 subtract, 3 multiply, 4 divide. Any other
            ' value leaves the row's fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = CStr(chiffre2d)
                calcul.chiffre2.Text = CStr(chiffre1g)
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger value goes first, so the exercise stays
                ' non-negative. With chiffre2d 2 and chiffre1g 3 the row reads 3 then 2. Equal
                ' values take the Else branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int yields 1 or
                ' 2. The factor order is a coin flip; Rnd 0.7 gives 2.4 and thus 2, so the piece's
                ' own value goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value with this piece's d value, ordered by the
            ' same rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = CStr(chiffre3g)
                    calcul.chiffre4.Text = CStr(chiffre1d)
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with this piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = CStr(chiffre4b)
                    calcul.chiffre6.Text = CStr(chiffre1h)
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1h)
                        calcul.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and get a disabled result box, so only present pairs
            ' can be answered.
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
            ' With only row 1 present there is nothing to total, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present row's operands are prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get the prefix only if their neighbour
            ' was found.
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
        ' Second attempt, only when the left anchor failed: anchor to a placed triangle on the
        ' right. This piece snaps 30 px left of it, and its own d side faces the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Tolerance window mirrors the first attempt with the target 30
                                ' pixels left of the anchor. An anchor at Left 100 accepts drops
                                ' with Left from 60 to 80.
                                If triangle44_4.Top - ctrl.Top <= 10 And triangle44_4.Top - ctrl.Top >= -10 And (triangle44_4.Left - (ctrl.Left - 30) <= 10 And triangle44_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_4.Top = ctrl.Top
                                        triangle44_4.Left = ctrl.Left - 30
                                        triangle44_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. The first and third
                                        ' attempts do not assign it.
                                        gauche = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Having anchored on the right, the other side neighbour must sit exactly 30 px to the
            ' left, with its d side facing this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle44_4.Left - 30 = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upper-neighbour test as in the first attempt, again filling chiffre4b and this
            ' time trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle44_4.Top - 53 = ctrl3.Top And triangle44_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap veto as after the first attempt, against the piece's new position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = True
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's g value with this piece's d value. Rows 2 and 3 use
            ' the left neighbour's d and the upper neighbour's b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' Some assignments here omit CStr and rely on the implicit numeric-to-string
                    ' conversion Visual Basic allows when strict typing is off.
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = CStr(chiffre1d)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Left neighbour's d value against this piece's g value.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Upper neighbour's b value against this piece's h value, identical in form to the
                ' first attempt's row 3.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4b)
                        calcul.chiffre6.Text = CStr(chiffre1h)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = CStr(chiffre4b)
                            calcul.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1h)
                            calcul.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Same placeholder handling as the first attempt, keyed on this attempt's flags
                ' trd2 and trh2.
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
                ' nombrechiffre prefixes follow the same presence rules, using trd2 and trh2.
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
        ' Third attempt, only when neither side anchor matched: anchor under a placed triangle.
        ' This piece's h side meets the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Looks for a drop within 10 pixels of a spot 53 pixels below the
                                ' anchor at the same Left. An anchor at Top 200 accepts a drop at
                                ' Top 258, since 258-200-53 gives 5, and the piece then snaps to
                                ' Top 253.
                                If triangle44_4.Top - ctrl.Top - 53 <= 10 And triangle44_4.Top - ctrl.Top - 53 >= -10 And (triangle44_4.Left - ctrl.Left <= 10 And triangle44_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle44_4.Top = ctrl.Top + 53
                                        triangle44_4.Left = ctrl.Left
                                        triangle44_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour, exactly 30 px left, must show code 2 or 4 on its d side. It
            ' fills row 2.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle44_4.Left - 30 = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour, exactly 30 px right, is read on its g side into chiffre4g. It
            ' fills row 3 instead of an upper neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle44_4.Left + 30 = ctrl3.Left And triangle44_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap veto once more for the position below the anchor.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = True
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the upper anchor's b value with this piece's h value. The assignments
            ' rely on implicit conversion to text.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                ' Left neighbour's d value against this piece's g value, as in the second attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 in this attempt uses the right neighbour's g value against this piece's d
                ' value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4g)
                        calcul.chiffre6.Text = CStr(chiffre1d)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = CStr(chiffre4g)
                            calcul.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1d)
                            calcul.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Placeholder and disabling rules as before, keyed on trd3 and trh3.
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
                ' Multiplier prefixes for this attempt, again only on rows whose neighbour was
                ' found.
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
        ' No anchor matched in any of the three attempts, so the piece goes back to triangle44_1's
        ' position. It was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_4.Top = triangle44_1.Top
            triangle44_4.Left = triangle44_1.Left
        End If
        ' Reached only when no rejection exited early. At most one of the three anchor flags can
        ' be set, so each accepted drop adds exactly one to the counter shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
