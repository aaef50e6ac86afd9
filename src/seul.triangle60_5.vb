' Handles the release of triangle60_5, one of the triangular pieces on Panel1, by snapping it to a
' piece that is already locked and turning each matching contact into an arithmetic exercise.
' Three attempts run in a fixed order: anchor on a piece to the left, then on one to the right,
' then on one below. A later attempt runs only if every earlier one found no anchor. For each
' candidate, a key built from the control name goes through couleur1 to couleur_triangle and, when
' the colour code fits, through chiffre to chiffrage, and the result is copied into class-level
' fields that a new calculseul window then displays.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Release handler for piece triangle60_5. A right click swaps it for triangle60_6. On every
    ''' other release it tries to lock the piece to a placed neighbour: first on its left, then on
    ''' its right, then below it. If a fit is found, the exercise window opens and the counter goes
    ''' up. If no fit is found, the piece goes back to the position of triangle60_2.
    ''' </summary>
    Private Sub triangle60_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_5.MouseUpEvent
        ' Right button: hide this piece and show triangle60_6 in its place, brought to the front
        ' so it is the one that gets the next clicks. The placement checks below do not run on
        ' triangle60_5.
        If e.button = 2 Then
            triangle60_5.Visible = False
            triangle60_6.Visible = True
            triangle60_6.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag state, but any button other than 2 still runs
        ' the full placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are class fields, so all nine are cleared on every release; a 1 left over
        ' from an earlier drop would otherwise open rows or branches that do not apply. trg1, trg2
        ' and trg3 record which attempt anchored the piece; the trd and trh flags record extra
        ' side and lower contacts found after that anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own operand values. chiffre1g is always paired with the value of the
        ' neighbour touching its left side, chiffre1d with the one touching its right side, and
        ' chiffre1b with the one below it.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 2
        ' First attempt: look for an anchor the piece sits 30 px to the right of. Only names
        ' ending in _2, _4 or _6 are tried, from triangle1_2 to triangle61_6. Each of these 183
        ' names is matched by scanning every control on Panel1, so the cost grows with both.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & Convert.ToString(a) & "_" & Convert.ToString(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a locked piece, the same state this handler
                        ' gives triangle60_5 when it snaps. Only anchors whose top lies more than
                        ' one triangle1_1 height above socle1 are accepted. The later
                        ' exact-position passes do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and the key "coul12_4d". Asking for 12
                            ' characters just takes whatever remains of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 has to be assigned before this call, and the test below
                            ' reads the outcome from couleur, so the two must stay in this order.
                            Call couleur_triangle()
                            ' The tolerance is ±10 px on both axes around the spot 30 px right of
                            ' the candidate. With the candidate at Left 200, Top 100, a drop at
                            ' Left 236, Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, both within
                            ' range, so the piece snaps.
                            If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left + 30) <= 10 And triangle60_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 on the candidate's key allow the
                                ' contact. Any other code cancels the whole drop at once, even if
                                ' another locked piece would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same key through chiffre, and its
                                    ' result is read from chiffred on the next line.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The loop continues after this snap, so any later candidate
                                    ' is tested against the snapped position rather than the drop
                                    ' position. Disabling the piece keeps it in place as a locked
                                    ' piece.
                                    triangle60_5.Top = ctrl.Top
                                    triangle60_5.Left = ctrl.Left + 30
                                    triangle60_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to where triangle60_2 sits. Enabled is
                                    ' not touched here because the piece has not been disabled yet
                                    ' in this path.
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Once anchored, look for a locked piece directly to the right. Exact equality is used
        ' instead of a tolerance because the piece now sits on the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & Convert.ToString(c) & "_" & Convert.ToString(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' With the piece snapped at Left 230, Top 100, only a locked piece
                                ' at exactly Left 260, Top 100 counts. Its "g" key is the one
                                ' checked.
                                If triangle60_5.Left + 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                    ' On this side, codes 2 or 4 fit. Any other code rejects the
                                    ' drop, even though the left contact matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' has to re-enable it as well as move it back; otherwise
                                        ' it would stay locked at triangle60_2's spot.
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Look for a locked piece directly below. Here 53 px is the vertical offset used
        ' throughout for the piece under this one.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & Convert.ToString(f) & "_" & Convert.ToString(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                ' For example, a piece snapped at Top 100, Left 230 needs a locked
                                ' piece at exactly Top 153, Left 230.
                                If triangle60_5.Top + 53 = ctrl3.top And triangle60_5.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 on the lower piece's "h" key fits.
                                    ' Other codes reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Occupancy check over the odd-suffixed names _1, _3 and _5, which include triangle60_5
        ' itself. If another locked piece already sits on exactly the same position, the drop is
        ' undone, even though contacts were matched above.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & Convert.ToString(h) & "_" & Convert.ToString(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since it is
                            ' disabled and in this name range once it has snapped.
                            If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                triangle60_5.Enabled = True
                                triangle60_5.Top = triangle60_2.Top
                                triangle60_5.Left = triangle60_2.Left
                                triangle60_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A new calculseul window is built for each successful drop. The three rows show the
        ' left-anchor pair, the right-side pair and the lower pair.
        If trg1 = 1 Then
            Dim resultat As New calculseul
            resultat.show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation chooses the sign for every row: 1 "+", 2 "-", 3 "x", 4 ":". With any other
            ' value the chiffre and signe labels are left untouched.
            If operation = 1 Then
                ' For addition the neighbour's value always comes first and this piece's value
                ' second.
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so the expected answer is not negative.
                ' With chiffre2d = 3 and chiffre1g = 7 the row reads 7 - 3. Equal values fall to
                ' the Else branch, which gives the same display either way.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd is in [0, 1). So 2 * Rnd() + 1
                ' lies in [1, 3), and Int gives 1 or 2, picking one of the two operand orders with
                ' equal odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                    resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. For 3 and 7 the row reads 7 : 3.
                ' Whether the quotient is whole is not checked here.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-side contact was found. It pairs that
            ' neighbour's value chiffre3g with chiffre1d, using the same ordering rules as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's value chiffre4h with chiffre1b, using the
            ' same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If
            ' Rows without a contact show "/" in both operand boxes and in their answer box. The
            ' answer box is also disabled so nothing can be typed there.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' The total is only disabled when both extra rows are absent. A single-row exercise
            ' therefore has no total, while two or three rows keep it.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' front of both of its operands. Empty rows keep their labels as they are.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when no left anchor was found. It mirrors the first one: the
        ' piece must sit 30 px to the left of a locked piece, and the values pair the opposite way
        ' round.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & Convert.ToString(a) & "_" & Convert.ToString(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()

                                ' With a candidate at Left 200, Top 100, the target is Left 170. A
                                ' drop at Left 165, Top 108 gives −5 and 8, both within ±10, so
                                ' the piece snaps there.
                                If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left - 30) <= 10 And triangle60_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's "g" key must give code 2 or 4, the same
                                    ' codes accepted for a right-side contact in the first
                                    ' attempt.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_5.Top = ctrl.Top
                                        triangle60_5.Left = ctrl.Left - 30
                                        triangle60_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here in this handler and is not read
                                        ' anywhere in it.
                                        gauche = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Look for a locked piece exactly 30 px to the left of the snapped position. Its "d"
            ' key must give code 3 or 4, the same rule as a left contact in the first attempt.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & Convert.ToString(c) & "_" & Convert.ToString(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Same lower-contact check as in the first attempt: a locked piece exactly 53 px
            ' below, with any code from 1 to 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & Convert.ToString(f) & "_" & Convert.ToString(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()

                                    If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Repeats the occupancy check for the position this attempt snapped to. A clash undoes
            ' the drop before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & Convert.ToString(h) & "_" & Convert.ToString(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' The window is filled as in the first attempt, but row one pairs the right-hand
            ' anchor's chiffre2g with chiffre1d, and row two pairs the left contact's chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then
                Dim resultat2 As New calculseul
                resultat2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first. With chiffre2g = 9 and chiffre1d = 5 the row reads 9 -
                    ' 5.
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = ":"
                End If
                ' Row two appears only if a contact on the left was found after anchoring on the
                ' right.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If
                ' Row three again uses chiffre4h, the value read by the lower-contact pass of this
                ' attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4h
                        resultat2.chiffre6.Text = chiffre1b
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' Same "/" filling and disabling of unused rows as in the first window.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If
                ' Same multiplier labels as in the first window, keyed on the trd2 and trh2 flags.
                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when neither side produced an anchor: the piece is placed on top
        ' of a locked piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & Convert.ToString(a) & "_" & Convert.ToString(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Adding 53 compares the piece's top with the spot 53 px above the
                                ' candidate. With the candidate at Top 300 and a drop at Top 250,
                                ' 250 − 300 + 53 = 3, which is within ±10. Left must also be
                                ' within ±10 of the candidate's Left.
                                If triangle60_5.Top - ctrl.Top + 53 <= 10 And triangle60_5.Top - ctrl.Top + 53 >= -10 And triangle60_5.Left - ctrl.Left <= 10 And triangle60_5.Left - ctrl.Left >= -10 Then
                                    ' For this lower anchor, any code from 1 to 4 on its "h" key
                                    ' fits. Other codes send the piece back and end the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping sets the top exactly 53 px above the anchor and
                                        ' aligns the left edges. Disabling the piece locks it
                                        ' there.
                                        triangle60_5.Top = ctrl.top - 53
                                        triangle60_5.Left = ctrl.Left
                                        triangle60_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' After sitting on the lower anchor, look for a locked piece exactly 30 px to the
            ' left. Its "d" key must give code 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & Convert.ToString(c) & "_" & Convert.ToString(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Then look for a locked piece exactly 30 px to the right. Its "g" key must give code
            ' 2 or 4. A mismatch on either side undoes the drop and re-enables the piece.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & Convert.ToString(f) & "_" & Convert.ToString(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle60_5.Left + 30 = ctrl3.Left And triangle60_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Final occupancy check for the position taken by this attempt. It works the same way
            ' as the two earlier checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & Convert.ToString(h) & "_" & Convert.ToString(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row one of this window pairs the lower anchor's chiffre2h with chiffre1b. Other rows
            ' are filled from the trd3 and trh3 flags.
            If trg3 = 1 Then
                Dim resultat3 As New calculseul
                resultat3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2h
                    resultat3.chiffre2.Text = chiffre1b
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. With chiffre2h = 4 and chiffre1b = 2 the row reads 4 - 2.
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = ":"
                End If
                ' Row two pairs chiffre3d with chiffre1g when trd3 is 1, using the same sign and
                ' ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4h
                        resultat3.chiffre6.Text = chiffre1b
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and their answer boxes disabled, as in the other
                ' windows. The total goes only when both extra rows are empty.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If
                ' Multiplier labels for this window, following the same rule as the other two.
                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful drop, whichever attempt anchored the piece. Drops
        ' undone by a mismatch or an occupied position end earlier with Exit Sub and never reach
        ' this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt found an anchor, the piece returns to triangle60_2's position. It was
        ' never disabled on this path, so it stays free to be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_5.Top = triangle60_2.Top
            triangle60_5.Left = triangle60_2.Left
        End If
    End Sub
End Class
