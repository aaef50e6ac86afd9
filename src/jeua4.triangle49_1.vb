' Handles the release of a dragged triangle piece on Panel1: it decides whether the piece snaps
' against pieces already placed and, if it does, opens an arithmetic window built from the numbers
' on the touching sides. Three attachment modes are tried in order: against a placed piece on the
' left, against one on the right, then on top of one below. A later mode runs only when no earlier
' mode snapped. Each mode snaps the piece, looks for neighbours in exact contact, rejects the drop
' if another placed piece ending in _1, _3 or _5 sits on the same spot, and then fills a new
' calculseul window with one to three operand pairs. Form-level state carries the colour lookup
' (couleur1 → couleur_triangle → couleur), the number lookup (chiffre → chiffrage →
' chiffreg/chiffred/chiffreh), the chosen operation and the placed-piece counter, and every
' rejected drop puts the piece back at triangle49_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle49_1. Only button 2 leaves before the
    ''' placement checks; a left release, and any other button, goes through the full placement
    ''' logic.
    ''' </summary>
    Private Sub triangle49_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_1.MouseUpEvent

        ' One calculseul window per attachment mode. At most one is created per release, because
        ' the mode 2 block runs only when trg1 is 0 and the mode 3 block only when trg1 and trg2
        ' are both 0.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' A right-button release swaps in triangle49_2, and the placement checks below do not run.
        If e.button = 2 Then
            triangle49_1.Visible = False
            triangle49_2.Visible = True
            ' BringToFront keeps the swapped-in piece drawn above any controls that overlap it on
            ' the panel.
            triangle49_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the shared _mouseDown flag; the checks below do not
        ' depend on it.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' trgN is set when mode N snaps the piece, and trdN and trhN when that mode also fills the
        ' second or third operand pair. They decide which rows of the window get filled, so every
        ' release must start them at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers for its g, d and b sides. Each is paired with the
        ' number of the neighbour side it touches; for example, a left neighbour's d value is
        ' paired with chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1b = 8

        ' Mode 1 looks for a placed (disabled) piece whose name ends in _2, _4 or _6 and that lies
        ' to the left of the drop. Each of the 183 names costs a full pass over Panel1.Controls,
        ' and the scan keeps going after a match.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name is built from both loop counters, so a = 7, b = 4 gives triangle7_4; a
                ' name with no control on the panel simply never matches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only placed pieces higher than socle1.Top minus one piece height can be
                        ' snap targets. The exact-contact neighbour scans further down drop this
                        ' height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives "12_4" and couleur1 becomes "coul12_4d". The d
                            ' suffix selects the side of that piece that faces the dropped piece
                            ' in this mode.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call as the colour found for the
                            ' name in couleur1, so couleur1 must be set before each call.
                            couleur_triangle()

                            ' The snap window is ±10 px around the spot 30 px right of the
                            ' candidate. With the candidate at Left 100, Top 200, a drop at Left
                            ' 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5. Both are inside
                            ' the window, so the piece snaps to Left 130, Top 200.
                            If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left + 30) <= 10 And triangle49_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colours 1 to 4 are accepted on a d side. A candidate in range
                                ' with any other colour rejects the whole drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre, and for a d name the
                                    ' result is taken from chiffred. It is copied into chiffre2d
                                    ' at once because later lookups reuse the same result fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle49_1.Top = ctrl.Top
                                    triangle49_1.Left = ctrl.Left + 30
                                    ' Enabled = False is what every scan here treats as "placed".
                                    ' The rejection paths further down turn it back on.
                                    triangle49_1.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle49_2's
                                    ' position and ends the handler before any window is opened or
                                    ' the counter changes.
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If


                    End If
                Next
            Next
        Next

        ' Mode 1, second pair: a placed piece exactly 30 px to the right at the same Top, checked
        ' on its g side. No tolerance is used here because the piece already sits at the snapped
        ' coordinates.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the piece snapped at Left 130, Top 200, only a
                                ' placed piece at Left 160, Top 200 counts.
                                If triangle49_1.Left + 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                    ' A g side accepts only colours 3 and 4, a narrower set than
                                    ' the 1 to 4 allowed on a d side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' On this path the snap has already disabled the piece, so
                                        ' it is re-enabled as well as moved back. Otherwise it
                                        ' would stay marked as placed at triangle49_2's spot.
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Mode 1, third pair: a placed piece exactly 53 px below with the same Left, checked on
        ' its h side with colour 1 or 4. Mode 2 uses the same 53 px vertical step, and mode 3 uses
        ' it to stack the piece above another.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With the piece at Top 200, Left 130, only a placed piece at Top
                                ' 253, Left 130 matches.
                                If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh


                                        trh1 = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' This overlap guard rejects the drop if any placed piece ending in _1, _3 or _5 sits at
        ' exactly the same Top and Left. The name test skips triangle49_1 itself, which is
        ' disabled at its own position after a snap. The guard runs even when mode 1 found
        ' nothing, and always before a window is created.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                triangle49_1.Enabled = True
                                triangle49_1.Top = triangle49_2.Top
                                triangle49_1.Left = triangle49_2.Left
                                triangle49_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' The mode 1 window pairs each neighbour's number with this piece's matching number. Row 1
        ' is the left neighbour's d value with chiffre1g, row 2 the right neighbour's g value with
        ' chiffre1d, and row 3 the lower neighbour's h value with chiffre1b.
        If trg1 = 1 Then

            calcul1 = New calculseul
            ' Show opens the form modelessly, so the fields below are filled after it is displayed
            ' and the handler does not wait for any input in it.
            calcul1.Show()
            ' operation selects the sign: 1 '+', 2 '-', 3 'x', 4 ':'. Any other value leaves the
            ' first row's operands and sign as the new form has them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first: chiffre2d = 5 with chiffre1g = 2
                ' shows 5 - 2. On a tie the else branch puts chiffre1g first, which shows the same
                ' two numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The order of the factors is random. Rnd() returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2; 1 puts the neighbour's number first. Randomize with no
                ' argument reseeds from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the subtraction rule and puts the larger number first:
                ' chiffre2d = 8 with chiffre1g = 2 shows 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour was found, using chiffre3g and
            ' chiffre1d with the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the lower neighbour was found, pairing chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows '/' in both operands and the answer box, and the
            ' answer box is disabled so that row takes no input.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' When neither extra row exists, the window holds a single pair and the total box is
            ' blanked with '/' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x",
            ' while m3/m4 and m5/m6 get it only if their row exists. For example, nombrechiffre =
            ' 3 shows "3 x"; labels of absent rows stay unchanged.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Mode 2 runs only when mode 1 did not snap. It looks for a placed piece 30 px to the
        ' right of the drop, checked on its g side with colour 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the candidate at Left 100, Top 200, a drop at Left
                                ' 62, Top 208 gives 62 − 70 = −8 and 208 − 200 = 8. Both are
                                ' within ±10, so the piece snaps to Left 70, Top 200.
                                If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left - 30) <= 10 And triangle49_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_1.Top = ctrl.Top
                                        triangle49_1.Left = ctrl.Left - 30
                                        triangle49_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here, and this handler never clears
                                        ' it.
                                        gauche = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Mode 2, second pair: a placed piece exactly 30 px to the left at the same Top,
            ' checked on its d side with any colour from 1 to 4; its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' The snap has already disabled the piece here too, so
                                            ' a mismatch both re-enables it and moves it back.
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Mode 2, third pair: the same exact 53 px-below check on an h side as in mode 1,
            ' writing chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as after mode 1, now checked against the mode 2 snap
            ' position. It runs whether or not mode 2 snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True

                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' The mode 2 window mirrors mode 1 with the sides swapped. Row 1 pairs the right
            ' neighbour's g value with chiffre1d, row 2 the left neighbour's d value with
            ' chiffre1g, and row 3 the lower neighbour's h value with chiffre1b.
            If trg2 = 1 Then

                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction keeps the larger number first: chiffre2g = 4 with chiffre1d = 1
                    ' shows 4 - 1.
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
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division puts the larger number first: chiffre2g = 6 with chiffre1d = 1
                    ' shows 6 : 1.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Missing rows and the total box are handled exactly as in the mode 1 window.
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

        ' Mode 3 runs only if neither side mode snapped. The piece is tried on top of a placed
        ' piece, checked on that piece's h side with colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 compares the drop against the spot one step above the
                                ' candidate. With the candidate at Top 300, Left 90, a drop at Top
                                ' 250, Left 95 gives 250 − 300 + 53 = 3 and 95 − 90 = 5, so the
                                ' piece snaps to Top 247, Left 90.
                                If triangle49_1.Top - ctrl.Top + 53 <= 10 And triangle49_1.Top - ctrl.Top + 53 >= -10 And triangle49_1.Left - ctrl.Left <= 10 And triangle49_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle49_1.Top = ctrl.Top - 53
                                        triangle49_1.Left = ctrl.Left
                                        triangle49_1.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' In mode 3 the side neighbours are checked next: first a placed piece exactly 30 px
            ' to the left on its d side, then one exactly 30 px to the right on its g side.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            ' The piece was disabled by the mode 3 snap, so a
                                            ' rejection re-enables it along with moving it back.
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This right-side check sets trd3, the same flag as the left-side check above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle49_1.Left + 30 = ctrl3.Left And triangle49_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap guard again, against the mode 3 position, and it still runs
            ' before the window is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The mode 3 window pairs the lower piece's h value (chiffre2h) with chiffre1b in row
            ' 1 and chiffre3d with chiffre1g in row 2. The sign and ordering rules are the same as
            ' in the other windows.
            If trg3 = 1 Then

                calcul3 = New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 3 with chiffre1b = 8 goes to the else branch and shows
                    ' 8 - 3.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows 2 and 3 fall back to '/' exactly as in the other two windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Only drops that snapped in some mode reach this point with a flag set, because every
        ' rejection has already left the handler. compteurtriangle goes up by one, and compteur
        ' shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No mode found a target within ±10 px, so nothing was disabled, and the piece simply
        ' returns to triangle49_2's position.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle49_1.Top = triangle49_2.Top
            triangle49_1.Left = triangle49_2.Left

        End If

    End Sub
End Class
