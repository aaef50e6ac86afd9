' Handles the release of the piece triangle23_5 on Panel1. A right click swaps it for
' triangle23_6. A drop tries to snap it beside a piece that is already placed, then builds an
' arithmetic exercise from the edges that touch. Three snap attempts run in order: anchor on the
' piece's left, anchor on its right, anchor below it. Each later attempt runs only when the
' earlier ones found no anchor. Every edge value is read through the shared fields
' couleur1/couleur and chiffre with the helpers couleur_triangle and chiffrage. A colour mismatch
' or an overlap sends the piece back to triangle23_2's position. A successful snap opens a
' calculseul form and counts the piece.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button carries the ActiveX control's button code rather than a MouseButtons value, so the
    ''' tests below compare it with plain integers 1 and 2.
    ''' </summary>
    Private Sub triangle23_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_5.MouseUpEvent

        ' In the ActiveX mouse event, button 2 is the right button. triangle23_6 replaces this
        ' piece and is brought to the front so other pieces do not cover it. The rest of the method
        ' does not run afterwards.
        If e.button = 2 Then
            triangle23_5.Visible = False
            triangle23_6.Visible = True
            triangle23_6.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag tracked in _mouseDown. Any other non-right code leaves
        ' _mouseDown untouched and still runs the snap logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers. chiffre1g is paired with a neighbour on its left,
        ' chiffre1d with a neighbour on its right, and chiffre1b with a neighbour below it, as the
        ' calculation rows further down show.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 7

        ' First attempt, anchor on the left. It walks every name triangle{a}_{b} with a from 1 to
        ' 61 and b in 2, 4, 6, and finds each name by scanning all of Panel1's controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables a piece when it snaps. Anchors must also sit higher than one
                        ' triangle1_1 height above socle1. For example, with socle1.Top at 500 and
                        ' a height of 60, only anchors with Top below 440 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 yields
                            ' the index suffix; 12 is only an upper bound on its length. For
                            ' triangle12_4 this gives "coul12_4d", the key for that piece's
                            ' right-hand edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 and leaves its answer in
                            ' couleur. couleur1 must therefore be set immediately before each
                            ' call, and couleur is read right after.
                            couleur_triangle()
                            ' A loose ±10 px match against the slot just right of the anchor
                            ' (anchor Left + 30). For example, piece at Top 212, Left 140 and
                            ' anchor at Top 205, Left 100: the Top difference is 7 and 140 − 130 =
                            ' 10, so the piece is accepted.
                            If (triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10) And (triangle23_5.Left - (ctrl.Left + 30) <= 10 And triangle23_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' The anchor's right edge accepts colour codes 3 or 4. Code 4 is
                                ' accepted on every edge in this handler.
                                If couleur = 3 Or couleur = 4 Then


                                    ' chiffrage reads the key from chiffre, and for a "d" key its
                                    ' result is picked up from chiffred. The order set-key, call,
                                    ' read must be kept.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' scans below use exact equality on Top and Left. In the
                                    ' example above the piece lands at Top 205, Left 130.
                                    triangle23_5.Top = ctrl.Top
                                    triangle23_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. It also makes the
                                    ' neighbour checks here treat it like the other placed pieces.
                                    triangle23_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle23_2's
                                    ' position and the handler stops before any form is shown or
                                    ' any count is made.
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If


                    End If
                Next ctrl
            Next b
        Next a
        ' Second scan, run only after a left anchor was found. It looks for a placed piece exactly
        ' 30 px to the right on the same row, to add a second calculation row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This time the neighbour's left-edge key ("g") is looked up,
                                ' since its left edge touches this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact match only. For example, a piece snapped to Left 130, Top
                                ' 205 needs the neighbour at Left 160, Top 205.
                                If triangle23_5.Left + 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then



                                    ' A left edge accepts codes 1 or 4. Otherwise the whole drop
                                    ' is undone, not just this row.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        ' The piece was already disabled by the snap, so it must
                                        ' be re-enabled here or it would stay locked at its home
                                        ' position.
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Third scan, for a placed piece exactly 53 px below with the same Left, to add the third
        ' calculation row.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' For a piece snapped at Top 205, Left 130, the neighbour must be
                                ' at Top 258, Left 130.
                                If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then

                                    ' The neighbour's "h" edge accepts codes 2 or 4. The value is
                                    ' stored in chiffre4h, which all three attempts share for the
                                    ' row below.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check against the odd-suffixed pieces (_1, _3, _5). It runs even when no anchor
        ' was found. A placed one at exactly this piece's position sends the piece home and ends
        ' the handler.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle23_5 itself has an odd
                            ' suffix and would otherwise match its own position once disabled.
                            If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then

                                triangle23_5.Enabled = True
                                triangle23_5.Top = triangle23_2.Top
                                triangle23_5.Left = triangle23_2.Left
                                triangle23_5.Enabled = True
                                Exit Sub


                            End If

                        End If

                    End If
                Next ctrl4
            Next i
        Next h

        ' Builds the exercise form for a left-anchor snap. Row one pairs the anchor's right value
        ' (chiffre2d) with this piece's left value (chiffre1g).
        If trg1 = 1 Then

            ' A new form is opened for each successful drop. Show returns immediately, so the
            ' labels are filled after the form is already visible.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise type: 1 writes "+", 2 "-", 3 "x" and 4 ":". Any other
            ' value leaves row one's operands and sign unset.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is never negative. With
                ' chiffre2d at 5 and chiffre1g at 8, the row reads 8 − 5.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0,1), so 2*Rnd()+1 lies in [1,3)
                ' and Int gives 1 or 2; for example Rnd 0.7 gives 2.4, then 2. Either order of the
                ' factors may appear.
                Randomize()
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
                ' Division also puts the larger number first, under the same rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row two is filled only if a right-hand neighbour matched. It pairs that neighbour's
            ' left value (chiffre3g) with this piece's right value (chiffre1d).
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

            ' Row three is filled only if a neighbour below matched. It pairs chiffre4h with this
            ' piece's chiffre1b.
            If trh1 = 1 Then


                If operation = 1 Then


                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If

            ' Rows with no touching neighbour are filled with "/" and their answer boxes are
            ' disabled, so only the real rows can be answered.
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
            ' With row one as the only row, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False


            End If

            ' When chiffremultiple is 1, each operand label of the rows actually used gets the
            ' prefix nombrechiffre & " x". Row one is always labelled.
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

        'demande si j'ai un triangle à gauche

        If trg1 = 0 Then



            ' Second attempt, reached only when no left anchor was found. It looks for an anchor
            ' on this piece's right, using the anchor's left-edge key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' ±10 px against the slot left of the anchor (anchor Left − 30).
                                ' For example, piece at Left 75 and anchor at Left 100 gives 75 −
                                ' 70 = 5, which is accepted; the snap below then sets Left to 70.
                                If (triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10) And (triangle23_5.Left - (ctrl.Left - 30) <= 10 And triangle23_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's left edge accepts 1 or 4. On a mismatch the
                                    ' piece goes home as in the first attempt.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_5.Top = ctrl.Top
                                        triangle23_5.Left = ctrl.Left - 30
                                        triangle23_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, which marks a snap to
                                        ' the left of an anchor.
                                        gauche = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If


                        End If
                    Next ctrl
                Next b
            Next a
            ' With a right anchor in place, this looks for a placed piece exactly 30 px to the
            ' left for row two, using that piece's right-edge key.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped at Left 70 needs the neighbour
                                    ' at Left 40 on the same Top.
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece is already disabled from the snap, so it
                                            ' is re-enabled before it returns home.
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Same check for a piece exactly 53 px below, as in the first attempt, but recorded in
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If
            ' The same overlap check with the odd-suffixed pieces, repeated after this attempt and
            ' before any form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then

                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If
                    Next ctrl4
                Next i
            Next h


            ' Form for a right-anchor snap. The roles swap: row one pairs the anchor's left value
            ' (chiffre2g) with this piece's right value (chiffre1d).
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger value goes first, so the subtraction result stays non-negative.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The order of the two factors is chosen at random, as in the first attempt.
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

                ' Row two pairs the left neighbour's right value (chiffre3d) with this piece's
                ' left value (chiffre1g).
                If trd2 = 1 Then

                    If operation = 1 Then


                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        ' The larger of the two operands is again written first.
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

                ' Row three uses the value below, exactly as in the first attempt.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If


                ' The unused rows and the total are blanked with "/" under the same rules as the
                ' first attempt, but driven by the trd2/trh2 flags.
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

                ' The multiplier labels are applied only to the rows filled in this attempt.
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

        ' Third attempt, only when neither side produced an anchor. The piece may snap so that it
        ' sits directly above a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit above socle1 applies to anchors here as in the
                            ' earlier attempts.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" key is looked up, since its top touches this
                                ' piece's underside.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression measures the gap to the slot 53 px above the
                                ' anchor. For example, piece Top 150 and anchor Top 205 give 150 −
                                ' 205 + 53 = −2, within ±10; Left must also be within ±10.
                                If (triangle23_5.Top - ctrl.Top + 53 <= 10 And triangle23_5.Top - ctrl.Top + 53 >= -10) And (triangle23_5.Left - ctrl.Left <= 10 And triangle23_5.Left - ctrl.Left >= -10) Then


                                    ' The anchor's "h" edge accepts 2 or 4. The matched value is
                                    ' kept in chiffre2h for row one.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh


                                        ' In the example above the piece lands at Top 152 with the
                                        ' anchor's Left, giving exact offsets for the following
                                        ' scans.
                                        triangle23_5.Top = ctrl.Top - 53
                                        triangle23_5.Left = ctrl.Left
                                        triangle23_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Looks for a placed piece exactly 30 px to the left. A match sets trd3 and stores
            ' that piece's right value in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For a piece at Left 100, the neighbour must be at Left 70 on
                                    ' the same Top.
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then


                                        ' A right edge accepts 3 or 4; on a mismatch the whole
                                        ' drop is undone.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Also looks exactly 30 px to the right, keyed on that piece's left edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_5.Left + 30 = ctrl3.Left And triangle23_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg


                                            ' Both the left-neighbour and the right-neighbour
                                            ' matches set the same flag, trd3.
                                            trd3 = 1

                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap test is repeated for the third attempt before its form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then

                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form for a snap above an anchor. Row one pairs the anchor's value (chiffre2h) with
            ' this piece's chiffre1b.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction and division below both put the larger operand first.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The multiplication order is random, as elsewhere.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"

                End If
                ' Row two is built when trd3 was set by either side scan.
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

                ' Row three depends on trh3, which is cleared at the top of this handler.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If


                ' Unused rows and the total are blanked with "/", as in the other attempts.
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

                ' The multiplier prefixes follow the same per-row rule as before.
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




        ' A snap in any of the three attempts counts as one more placed piece. compteur displays
        ' the running total held in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched in any attempt, so the dropped piece returns to triangle23_2's
        ' position. It stays enabled because it was never snapped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle23_5.Top = triangle23_2.Top
            triangle23_5.Left = triangle23_2.Left


        End If

    End Sub
End Class
