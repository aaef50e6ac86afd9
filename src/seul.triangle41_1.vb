' Handles the release of the draggable piece triangle41_1 on Panel1. A right click swaps it for
' triangle41_2; a normal release tries to snap it beside a piece that is already placed, and then
' quizzes the player on the numbers along the touching edges. Three attempts run in order, looking
' for a neighbour on the left, then on the right, then below, and each scans every triangleN_K
' control by name. Edge data moves through shared fields: couleur1 or chiffre is set, then
' couleur_triangle or chiffrage is called, then couleur or chiffred/chiffreg/chiffreh is read.
' After a snap the piece also gathers the other neighbours' numbers and is rejected if it sits
' exactly on another placed piece; a new calculseul form gets one operand pair per touching edge,
' using the operator in the shared operation field. A failed edge test or an overlap sends the
' piece back to triangle41_2's position, and a successful snap increases compteurtriangle by one.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs each time a mouse button is released over triangle41_1. All neighbour data passes
    ''' through form-level fields (trg*, trd*, trh*, chiffre*, couleur1, couleur, chiffre, mul), so
    ''' the order of the blocks below matters: each block reads what the earlier ones wrote.
    ''' </summary>
    Private Sub triangle41_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_1.MouseUpEvent
        ' Button value 2 is the right button: the piece is hidden and triangle41_2 is shown on top
        ' in its place, and neither snapping nor the quiz happens on that release.
        If e.button = 2 Then
            triangle41_1.Visible = False
            triangle41_2.Visible = True
            triangle41_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag; any other button besides the right one
        ' falls through to the snapping logic with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers for this piece's own g, d and b edges, each later paired with the number
        ' read from the neighbour touching that edge; for example, a neighbour on the left always
        ' meets chiffre1g = 1.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 1
        ' Attempt 1 looks for a placed piece lying to the left of triangle41_1. Only names ending
        ' in _2, _4 or _6 are generated, for indices 1 through 61, so triangle41_1 itself (suffix
        ' _1) never matches in this scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Builds names such as triangle5_2; a name that matches no control on Panel1
                ' simply finds nothing in the inner loop.
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is walked in full for every generated name and the loop never
                ' breaks, so if several pieces qualify, the last one matched is where the piece
                ' ends up.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the state this handler puts triangle41_1 in once it
                        ' snaps, so only pieces already fixed in place count as neighbours. Pieces
                        ' whose Top is not strictly above socle1.Top minus triangle1_1.Height are
                        ' ignored.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle5_2 gives the key coul5_2d. The trailing letter selects
                            ' which edge of the neighbour is read; d is the letter this handler
                            ' uses for every neighbour lying to the left.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            ' couleur1 must be prepared before this call, because couleur is
                            ' tested immediately afterwards to accept or reject the edge.
                            couleur_triangle()
                            ' Tolerance window of ±10 px around the spot 30 px right of the
                            ' neighbour. Example: a neighbour at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5, both in
                            ' range, so the piece qualifies.
                            If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left + 30) <= 10 And triangle41_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a neighbour on the left, couleur values 1 to 4 are accepted;
                                ' any other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same key placed in chiffre, and
                                    ' its chiffred result is copied into chiffre2d before the next
                                    ' scan sets chiffre again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly onto the neighbour's row and 30 px to its
                                    ' right. The later neighbour scans depend on these exact
                                    ' coordinates, because they compare with = rather than with a
                                    ' tolerance.
                                    triangle41_1.Top = ctrl.Top
                                    triangle41_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle41_1 as placed, the same state the
                                    ' scans test on other pieces.
                                    triangle41_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected edge: the piece returns to triangle41_2's position
                                    ' and the handler stops, skipping the quiz and the counter.
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, the next scan looks for a second placed piece immediately to its
        ' right (exactly 30 px further, same Top) and reads that piece's g edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' Exact equality works here only because the snap above copied the
                                ' neighbour's Top and derived Left directly; there is no ±10 slack
                                ' on this test.
                                If triangle41_1.Left + 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                    ' The right-hand neighbour is accepted only for couleur 2 or
                                    ' 4, a narrower set than the 1 to 4 accepted on the left.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's number is kept in chiffre3g for
                                        ' row 2 of the quiz, and trd1 marks that row as used.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched second neighbour undoes the snap
                                        ' completely: the position goes back to triangle41_2's,
                                        ' and the piece is re-enabled so it can be dragged again.
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece directly below, exactly 53 px lower at the same Left, and reads
        ' its h edge; only couleur 1 or 4 is accepted there.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number goes into chiffre4h for row
                                        ' 3, and trh1 marks that row as used.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: scans the odd-suffixed pieces (_1, _3, _5) and rejects the drop if any
        ' disabled one occupies exactly triangle41_1's Top and Left. This runs even when attempt 1
        ' did not snap, so it then checks the spot where the piece was dropped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test keeps the piece from matching itself, since after a
                            ' snap it is disabled and would otherwise satisfy every other
                            ' condition.
                            If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                triangle41_1.Enabled = True
                                triangle41_1.Top = triangle41_2.Top
                                triangle41_1.Left = triangle41_2.Left
                                triangle41_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt 1 succeeded: a new calculseul form is opened and filled with one row per
        ' touching edge. Row 1 is always filled from chiffre2d and chiffre1g; rows 2 and 3 are
        ' filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calcul As calculseul
            ' A fresh form is created on every successful drop, so each placed piece gets its own
            ' quiz window.
            calcul = New calculseul
            calcul.Show()
            ' Timer2 is started and valide.Text is set to "1" at the moment the quiz opens, in
            ' each of the three attempts alike.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the operator: 1 adds in the given order, 2 subtracts with the larger
            ' number first, 3 multiplies in random order, and 4 divides with the larger number
            ' first. Any other value leaves row 1's labels untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first, so the subtraction shown is never negative.
                ' Example: chiffre2d = 3 and chiffre1g = 1 show 3 - 1; on a tie the else branch
                ' puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since 2 * Rnd() lies in [0, 2), Int(...
                ' + 1) yields 1 or 2 with roughly equal chance, and that picks which operand is
                ' shown first.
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
                ' Division orders its operands like subtraction, larger first; for example, 5 and
                ' 1 show as 5 : 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d = 5, using
            ' the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre3g = 2 is not greater than 5, so the else
                    ' branch shows 5 - 2.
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
            ' Row 3 pairs the lower neighbour's chiffre4h with the bottom number chiffre1b = 1.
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

            ' Rows without a neighbour are blanked with "/" and their answer boxes are disabled,
            ' so only real pairs can be answered.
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
            ' With neither extra row in use, the total box is disabled as well, leaving row 1 as
            ' the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label is prefixed with nombrechiffre
            ' and " x"; rows 2 and 3 get the prefix only if their neighbour was found.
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

        ' Attempt 2 is tried only if attempt 1 did not snap: the placed neighbour must lie to the
        ' right, with the same name, Enabled and socle1 filters as attempt 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The target spot is 30 px left of the neighbour. Example: a
                                ' neighbour at Left 200, Top 100 and a drop at Left 165, Top 108
                                ' give 165 - 170 = -5 and 8, so the piece snaps to Left 170, Top
                                ' 100.
                                If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left - 30) <= 10 And triangle41_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Reads the neighbour's g edge and accepts only couleur 2 or
                                    ' 4, the same rule attempt 1 applies to a right-hand
                                    ' neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_1.Top = ctrl.Top
                                        triangle41_1.Left = ctrl.Left - 30
                                        triangle41_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only when attempt 2 snaps; this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Then looks exactly 30 px to the left for a second neighbour, reading its d edge with
            ' couleur 1 to 4 accepted, which mirrors attempt 1's first scan.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is identical to attempt 1's: 53 px below, h edge, couleur
            ' 1 or 4, stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as after attempt 1, now applied to the position attempt 2 may
            ' have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 2's quiz: row 1 pairs chiffre2g with chiffre1d, row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 is the same lower pairing as before.
            If trg2 = 1 Then
                Dim calcul2 As calculseul
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: chiffre2g = 2 and chiffre1d = 5 take the else
                    ' branch and show 5 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Here the left neighbour's number faces chiffre1g = 1; for example,
                        ' chiffre3d = 4 gives 4 - 1.
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked and disabled exactly as on attempt 1's form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Same multiple-digit prefixing as attempt 1, keyed to trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side attempt snapped: the placed neighbour must lie
        ' below, and is read through its h edge with couleur 1 or 4 accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' Adding 53 compares the drop with the spot 53 px above the
                                ' neighbour. Example: neighbour Top 300 and drop Top 250 give 250
                                ' - 300 + 53 = 3, inside ±10, so the piece snaps to Top 247 at the
                                ' neighbour's Left.
                                If triangle41_1.Top - ctrl.Top + 53 <= 10 And triangle41_1.Top - ctrl.Top + 53 >= -10 And triangle41_1.Left - ctrl.Left <= 10 And triangle41_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle41_1.Top = ctrl.Top - 53
                                        triangle41_1.Left = ctrl.Left
                                        triangle41_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping above the lower piece, the scan looks exactly 30 px to the left for a
            ' d edge (couleur 1 to 4) and records it as chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks exactly 30 px to the right for a g edge (couleur 2 or 4); a match stores
            ' chiffre3g and sets the same trd3 flag as the left-side match.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle41_1.Left + 30 = ctrl3.Left And triangle41_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard again, applied after attempt 3's snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 3's quiz: row 1 pairs the lower neighbour's chiffre2h with the bottom number
            ' chiffre1b, and row 2 uses chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim Calcul3 As calculseul
                Calcul3 = New calculseul
                Calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    Calcul3.chiffre1.Text = chiffre2h
                    Calcul3.chiffre2.Text = chiffre1b
                    Calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        Calcul3.chiffre1.Text = chiffre2h
                        Calcul3.chiffre2.Text = chiffre1b
                    Else
                        Calcul3.chiffre1.Text = chiffre1b
                        Calcul3.chiffre2.Text = chiffre2h
                    End If
                    Calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Calcul3.chiffre1.Text = chiffre2h
                        Calcul3.chiffre2.Text = chiffre1b
                    Else
                        Calcul3.chiffre1.Text = chiffre1b
                        Calcul3.chiffre2.Text = chiffre2h
                    End If
                    Calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Example with operation 4, chiffre2h = 1 and chiffre1b = 1: the tie takes the
                    ' else branch and shows 1 : 1.
                    If chiffre2h > chiffre1b Then
                        Calcul3.chiffre1.Text = chiffre2h
                        Calcul3.chiffre2.Text = chiffre1b
                    Else
                        Calcul3.chiffre1.Text = chiffre1b
                        Calcul3.chiffre2.Text = chiffre2h
                    End If
                    Calcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        Calcul3.chiffre3.Text = chiffre3d
                        Calcul3.chiffre4.Text = chiffre1g
                        Calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calcul3.chiffre3.Text = chiffre3d
                            Calcul3.chiffre4.Text = chiffre1g
                        Else
                            Calcul3.chiffre3.Text = chiffre1g
                            Calcul3.chiffre4.Text = chiffre3d
                        End If
                        Calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul3.chiffre3.Text = chiffre3d
                            Calcul3.chiffre4.Text = chiffre1g
                        Else
                            Calcul3.chiffre3.Text = chiffre1g
                            Calcul3.chiffre4.Text = chiffre3d
                        End If
                        Calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calcul3.chiffre3.Text = chiffre3d
                            Calcul3.chiffre4.Text = chiffre1g
                        Else
                            Calcul3.chiffre3.Text = chiffre1g
                            Calcul3.chiffre4.Text = chiffre3d
                        End If
                        Calcul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        Calcul3.chiffre5.Text = chiffre4h
                        Calcul3.chiffre6.Text = chiffre1b
                        Calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Calcul3.chiffre5.Text = chiffre4h
                            Calcul3.chiffre6.Text = chiffre1b
                        Else
                            Calcul3.chiffre5.Text = chiffre1b
                            Calcul3.chiffre6.Text = chiffre4h
                        End If
                        Calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Calcul3.chiffre5.Text = chiffre4h
                            Calcul3.chiffre6.Text = chiffre1b
                        Else
                            Calcul3.chiffre5.Text = chiffre1b
                            Calcul3.chiffre6.Text = chiffre4h
                        End If
                        Calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Calcul3.chiffre5.Text = chiffre4h
                            Calcul3.chiffre6.Text = chiffre1b
                        Else
                            Calcul3.chiffre5.Text = chiffre1b
                            Calcul3.chiffre6.Text = chiffre4h
                        End If
                        Calcul3.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked and disabled as on the other two forms.
                If trd3 = 0 Then
                    Calcul3.chiffre3.Text = "/"
                    Calcul3.chiffre4.Text = "/"
                    Calcul3.resultat2.Text = "/"
                    Calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Calcul3.chiffre5.Text = "/"
                    Calcul3.chiffre6.Text = "/"
                    Calcul3.resultat3.Text = "/"
                    Calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Calcul3.total.Text = "/"
                    Calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Calcul3.m1.Text = nombrechiffre & " x"
                    Calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Calcul3.m3.Text = nombrechiffre & " x"
                        Calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Calcul3.m5.Text = nombrechiffre & " x"
                        Calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises by exactly one per successful drop, whichever attempt snapped;
        ' rejected drops have already left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, because no qualifying neighbour was within range, so the piece
        ' returns to triangle41_2's position. It was never disabled on this path, so it stays
        ' draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_1.Top = triangle41_2.Top
            triangle41_1.Left = triangle41_2.Left
        End If

    End Sub


End Class
