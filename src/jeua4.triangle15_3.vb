' Handles the release of the draggable piece triangle15_3 on Panel1: a right click swaps it for
' triangle15_4, and any other release tries to lock it against a piece already placed there. Three
' placements are tried in order: to the right of a placed piece, to its left, then above it.
' Whichever matches first is the only one tried, and the later ones are skipped. For each
' placement the touching sides of neighbouring pieces are checked by colour code, and their
' numbers are collected into class-level fields through couleur_triangle and chiffrage. When a
' placement succeeds, a new calculseul window lists one exercise row per touching side. A wrong
' colour or an overlap sends the piece back to triangle15_2's position instead. Both helpers take
' their input from fields set just before the call: couleur1 for couleur_triangle, chiffre for
' chiffrage.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Neighbouring pieces are exactly 30 px apart horizontally and 53 px apart vertically, and a
    ''' drop within 10 px of a slot is captured. Every early Exit Sub returns before the form and
    ''' the counter, so a rejected drop neither opens a window nor counts.
    ''' </summary>
    Private Sub triangle15_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_3.MouseUpEvent
        ' After the swap to triangle15_4 the handler exits, so the snap logic below does not run for
        ' triangle15_3.
        If e.button = 2 Then
            triangle15_3.Visible = False
            triangle15_4.Visible = True
            ' Brings the swapped-in piece to the front of Panel1's z-order, so it is drawn above
            ' any pieces that overlap it.
            triangle15_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears the drag flag. A release with any button other than 1 or
            ' 2 still runs the snap logic below but leaves _mouseDown unchanged.
            _mouseDown = False
        End If
        '*********************************************************************************************************************
        trg1 = 0
        ' These flags are fields, not locals. Each release must clear them so that matches from
        ' the previous drop cannot decide the phase, the rows or the counter of this one.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle15_3's own operands. chiffre1g is paired with a neighbour on its left,
        ' chiffre1d with one on its right, and chiffre1b with one below it.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1b = 5
        '*********************************************************************************************************************
        For a = 1 To 61
            ' First placement: triangle15_3 is set just to the right of a placed piece. Only names
            ' ending in _2, _4 or _6 are candidates, which gives 61 × 3 = 183 names.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is found by scanning every direct child of Panel1. A name that no
                ' control has simply produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. Its Top must also
                        ' lie higher than socle1.Top minus one triangle height.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8 letters of "triangle". For example,
                            ' "triangle12_4" gives "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 must already
                            ' name the side to be checked.
                            couleur_triangle()
                            ' Capture window of ±10 px around the slot at the neighbour's Left +
                            ' 30. For example, a neighbour at Left 200, Top 100 and a drop at Left
                            ' 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5, so the piece
                            ' snaps.
                            If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left + 30) <= 10 And triangle15_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Each side letter accepts one code plus 4 in every check of this
                                ' handler: "g" takes 1, "d" takes 2, "h" takes 3.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must name the side before chiffrage runs, and the
                                    ' result is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving the piece to the exact slot is what lets the later
                                    ' neighbour checks use exact equality instead of a tolerance.
                                    triangle15_3.Top = ctrl.Top
                                    triangle15_3.Left = ctrl.Left + 30
                                    ' Disabled marks the piece as placed, using the same rule the
                                    ' loops here apply to other pieces.
                                    triangle15_3.Enabled = False
                                    ' A set trg1 means the piece was placed to the right of a
                                    ' neighbour, so the left and above placements below are
                                    ' skipped.
                                    trg1 = 1
                                Else
                                    ' Wrong colour on the captured side: the piece goes back to
                                    ' triangle15_2's position and the handler stops, with no flag
                                    ' set, no window and no count.
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '***********************************************************************************************************************
        If trg1 = 1 Then
            ' With the piece locked, this looks for a placed neighbour exactly 30 px to its right.
            ' For example, a piece snapped to Left 230 is matched with one at Left 260 on the same
            ' Top.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the capture search, this follow-up check places no limit
                            ' relative to socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact comparison, which only works because the capture step
                                ' wrote exact coordinates.
                                If triangle15_3.Left + 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This number fills row 2 of the exercise window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash on a second side undoes the whole drop, even
                                        ' though the first side matched. The piece is enabled
                                        ' again because the capture step had disabled it.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*********************************************************************************************************************
        If trg1 = 1 Then
            ' This looks for a placed neighbour directly below, 53 px lower at the same Left. For
            ' example, a piece at Top 100 is matched with one at Top 153.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' This number fills row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same rollback as for the right-hand neighbour: home
                                        ' position, enabled again, no window.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*********************************************************************************************************************
        '****************************************************************************************************************
        For h = 1 To 61
            ' Overlap check on pieces named _1, _3 or _5. It runs whether or not the first
            ' placement matched.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle15_3 is itself one of the names built here (h = 15, i = 3),
                            ' so it is excluded by name so that it does not match itself.
                            If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                ' If another placed piece occupies the exact same slot,
                                ' triangle15_3 is enabled again, returned home, and the handler
                                ' ends before any window opens.
                                triangle15_3.Enabled = True
                                triangle15_3.Top = triangle15_2.Top
                                triangle15_3.Left = triangle15_2.Left
                                triangle15_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '****************************************************************************************************************
        'lien avec la fiche contrôle affichage
        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. The window is never
            ' reused.
            Dim calculu As New calculseul
            ' The window is shown first and its labels are filled in afterwards. Each row is a
            ' pair of operands and a sign chosen by operation.
            calculu.Show()
            ' operation codes 1 to 4 select +, −, × and :. Any other value leaves row 1 as the
            ' form provides it.
            If operation = 1 Then
                ' For addition the neighbour's number always comes first and triangle15_3's number
                ' second.
                calculu.chiffre1.Text = chiffre2d
                calculu.chiffre2.Text = chiffre1g
                calculu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. For example, 7
                ' against 4 shows 7 − 4. When the two are equal the Else branch runs and chiffre1g
                ' comes first.
                If chiffre2d > chiffre1g Then
                    calculu.chiffre1.Text = chiffre2d
                    calculu.chiffre2.Text = chiffre1g
                Else
                    calculu.chiffre1.Text = chiffre1g
                    calculu.chiffre2.Text = chiffre2d
                End If
                calculu.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The generator is reseeded from the system timer before each draw.
                Randomize()
                ' Rnd lies in [0, 1), so Int(2 × Rnd + 1) is 1 or 2. For example, Rnd = 0.7 gives
                ' Int(2.4) = 2, which puts triangle15_3's number first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculu.chiffre1.Text = chiffre2d
                    calculu.chiffre2.Text = chiffre1g
                Else
                    calculu.chiffre1.Text = chiffre1g
                    calculu.chiffre2.Text = chiffre2d
                End If
                calculu.signe1.Text = "x"
            Else
                ' Division uses the same greater-first order as subtraction, so a larger number is
                ' never divided by a smaller one shown first.
                If operation = 4 Then
                    If chiffre2d > chiffre1g Then
                        calculu.chiffre1.Text = chiffre2d
                        calculu.chiffre2.Text = chiffre1g
                    Else
                        calculu.chiffre1.Text = chiffre1g
                        calculu.chiffre2.Text = chiffre2d
                    End If
                    calculu.signe1.Text = ":"
                End If
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that piece's
            ' "g" number with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculu.chiffre3.Text = chiffre3g
                    calculu.chiffre4.Text = chiffre1d
                    calculu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction order for row 2 follows the same comparison rule as row 1.
                    If chiffre3g > chiffre1d Then
                        calculu.chiffre3.Text = chiffre3g
                        calculu.chiffre4.Text = chiffre1d
                    Else
                        calculu.chiffre3.Text = chiffre1d
                        calculu.chiffre4.Text = chiffre3g
                    End If
                    calculu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own operand order, so two rows can come
                    ' out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculu.chiffre3.Text = chiffre3g
                        calculu.chiffre4.Text = chiffre1d
                    Else
                        calculu.chiffre3.Text = chiffre1d
                        calculu.chiffre4.Text = chiffre3g
                    End If
                    calculu.signe2.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre3g > chiffre1d Then
                            calculu.chiffre3.Text = chiffre3g
                            calculu.chiffre4.Text = chiffre1d
                        Else
                            calculu.chiffre3.Text = chiffre1d
                            calculu.chiffre4.Text = chiffre3g
                        End If
                        calculu.signe2.Text = ":"
                    End If
                End If
            End If
            ' Row 3 is filled only when the neighbour below matched. It pairs its "h" number with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculu.chiffre5.Text = chiffre4h
                    calculu.chiffre6.Text = chiffre1b
                    calculu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger of the two row-3 operands is shown first, as in the other rows.
                    If chiffre4h > chiffre1b Then
                        calculu.chiffre5.Text = chiffre4h
                        calculu.chiffre6.Text = chiffre1b
                    Else
                        calculu.chiffre5.Text = chiffre1b
                        calculu.chiffre6.Text = chiffre4h
                    End If
                    calculu.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculu.chiffre5.Text = chiffre4h
                        calculu.chiffre6.Text = chiffre1b
                    Else
                        calculu.chiffre5.Text = chiffre1b
                        calculu.chiffre6.Text = chiffre4h
                    End If
                    calculu.signe3.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculu.chiffre5.Text = chiffre4h
                            calculu.chiffre6.Text = chiffre1b
                        Else
                            calculu.chiffre5.Text = chiffre1b
                            calculu.chiffre6.Text = chiffre4h
                        End If
                        calculu.signe3.Text = ":"
                    End If
                End If
            End If
            ' With no right-hand neighbour, row 2 shows "/" placeholders and its answer box is
            ' disabled, so it cannot be filled in.
            If trd1 = 0 Then
                calculu.chiffre3.Text = "/"
                calculu.chiffre4.Text = "/"
                calculu.resultat2.Text = "/"
                calculu.resultat2.Enabled = False
            End If
            ' The same placeholder treatment for row 3 when nothing was matched below.
            If trh1 = 0 Then
                calculu.chiffre5.Text = "/"
                calculu.chiffre6.Text = "/"
                calculu.resultat3.Text = "/"
                calculu.resultat3.Enabled = False
            End If
            ' Row 1 is always present here, so the total is disabled only when both extra rows are
            ' missing and there is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculu.total.Text = "/"
                calculu.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label used is prefixed with nombrechiffre
            ' and " x".
            If chiffremultiple = 1 Then
                calculu.m1.Text = nombrechiffre & " x"
                calculu.m2.Text = nombrechiffre & " x"
                ' Prefixes are written only for the rows that actually hold operands, so
                ' placeholder rows stay plain.
                If trd1 = 1 Then
                    calculu.m3.Text = nombrechiffre & " x"
                    calculu.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculu.m5.Text = nombrechiffre & " x"
                    calculu.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '############################################################################################################################
        If trg1 = 0 Then
            ' Second placement, tried only when the first found nothing: triangle15_3 is set 30 px
            ' to the left of a placed piece.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The captured piece touches triangle15_3 on that piece's "g"
                                ' side, so the "g" colour is checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Capture window of ±10 px around the neighbour's Left − 30. For
                                ' example, a neighbour at Left 200, Top 100 and a drop at Left
                                ' 165, Top 104 give −5 and 4, so the piece snaps to Left 170, Top
                                ' 100.
                                If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left - 30) <= 10 And triangle15_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's "g" number becomes row 1, paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle15_3.Top = ctrl.Top
                                        triangle15_3.Left = ctrl.Left - 30
                                        triangle15_3.Enabled = False
                                        ' A set trg2 also keeps the third placement from running.
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch on the captured side sends the piece
                                        ' home and ends the handler with no window.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '##########################################################################################################
            ' pour le triangle clique on prend en compte le deuxième chiffre
            If trg2 = 1 Then
                ' This looks for a second placed neighbour 30 px further left. For example, a
                ' piece snapped to Left 170 is matched with one at Left 140 on the same Top.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The left-hand neighbour touches triangle15_3 on its "d"
                                    ' side, so the "d" code is checked.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Stored for row 2, where it is paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Rollback as before: home position, re-enabled
                                            ' because the capture step had disabled it, and no
                                            ' window.
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*************************************************************************************************************************
            If trg2 = 1 Then
                ' Neighbour below at Top + 53 and the same Left, checked exactly as in the first
                ' placement.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' This reuses chiffre4h, the same field the first
                                            ' placement fills for row 3.
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' A clash below undoes the drop even though both
                                            ' horizontal checks passed.
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '****************************************************************************************************************
            For h = 1 To 61
                ' Overlap check for the second placement. It runs even when trg2 is 0, and it
                ' sends the piece home on an exact collision.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test keeps triangle15_3 from colliding with itself.
                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '****************************************************************************************************************
            If trg2 = 1 Then
                ' A new calculseul window for the left placement, filled with the same row logic
                ' as the first window.
                Dim calculdeux As New calculseul
                calculdeux.Show()
                If operation = 1 Then
                    ' Row 1 pairs the captured neighbour's "g" number with triangle15_3's
                    ' right-side number chiffre1d.
                    calculdeux.chiffre1.Text = chiffre2g
                    calculdeux.chiffre2.Text = chiffre1d
                    calculdeux.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater of chiffre2g and chiffre1d is shown first for subtraction.
                    If chiffre2g > chiffre1d Then
                        calculdeux.chiffre1.Text = chiffre2g
                        calculdeux.chiffre2.Text = chiffre1d
                    Else
                        calculdeux.chiffre1.Text = chiffre1d
                        calculdeux.chiffre2.Text = chiffre2g
                    End If
                    calculdeux.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, drawn as 1 or 2 exactly as in the
                    ' first window.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculdeux.chiffre1.Text = chiffre2g
                        calculdeux.chiffre2.Text = chiffre1d
                    Else
                        calculdeux.chiffre1.Text = chiffre1d
                        calculdeux.chiffre2.Text = chiffre2g
                    End If
                    calculdeux.signe1.Text = "x"
                Else
                    If operation = 4 Then
                        ' Division puts the operand that compares greater first.
                        If chiffre2g > chiffre1d Then
                            calculdeux.chiffre1.Text = chiffre2g
                            calculdeux.chiffre2.Text = chiffre1d
                        Else
                            calculdeux.chiffre1.Text = chiffre1d
                            calculdeux.chiffre2.Text = chiffre2g
                        End If
                        calculdeux.signe1.Text = ":"
                    End If
                End If
                ' Row 2 pairs the far-left neighbour's "d" number with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdeux.chiffre3.Text = chiffre3d
                        calculdeux.chiffre4.Text = chiffre1g
                        calculdeux.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The greater row-2 operand leads the subtraction.
                        If chiffre3d > chiffre1g Then
                            calculdeux.chiffre3.Text = chiffre3d
                            calculdeux.chiffre4.Text = chiffre1g
                        Else
                            calculdeux.chiffre3.Text = chiffre1g
                            calculdeux.chiffre4.Text = chiffre3d
                        End If
                        calculdeux.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' A fresh random draw for this row's multiplication order.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdeux.chiffre3.Text = chiffre3d
                            calculdeux.chiffre4.Text = chiffre1g
                        Else
                            calculdeux.chiffre3.Text = chiffre1g
                            calculdeux.chiffre4.Text = chiffre3d
                        End If
                        calculdeux.signe2.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calculdeux.chiffre3.Text = chiffre3d
                                calculdeux.chiffre4.Text = chiffre1g
                            Else
                                calculdeux.chiffre3.Text = chiffre1g
                                calculdeux.chiffre4.Text = chiffre3d
                            End If
                            calculdeux.signe2.Text = ":"
                        End If
                    End If
                End If
                ' Row 3 pairs the "h" number of the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdeux.chiffre5.Text = chiffre4h
                        calculdeux.chiffre6.Text = chiffre1b
                        calculdeux.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' The greater row-3 operand leads the subtraction.
                        If chiffre4h > chiffre1b Then
                            calculdeux.chiffre5.Text = chiffre4h
                            calculdeux.chiffre6.Text = chiffre1b
                        Else
                            calculdeux.chiffre5.Text = chiffre1b
                            calculdeux.chiffre6.Text = chiffre4h
                        End If
                        calculdeux.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculdeux.chiffre5.Text = chiffre4h
                            calculdeux.chiffre6.Text = chiffre1b
                        Else
                            calculdeux.chiffre5.Text = chiffre1b
                            calculdeux.chiffre6.Text = chiffre4h
                        End If
                        calculdeux.signe3.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre4h > chiffre1b Then
                                calculdeux.chiffre5.Text = chiffre4h
                                calculdeux.chiffre6.Text = chiffre1b
                            Else
                                calculdeux.chiffre5.Text = chiffre1b
                                calculdeux.chiffre6.Text = chiffre4h
                            End If
                            calculdeux.signe3.Text = ":"
                        End If
                    End If
                End If
                ' Missing row 2 becomes "/" placeholders, and its answer box is disabled.
                If trd2 = 0 Then
                    calculdeux.chiffre3.Text = "/"
                    calculdeux.chiffre4.Text = "/"
                    calculdeux.resultat2.Text = "/"
                    calculdeux.resultat2.Enabled = False
                End If
                ' Missing row 3 gets the same placeholder treatment.
                If trh2 = 0 Then
                    calculdeux.chiffre5.Text = "/"
                    calculdeux.chiffre6.Text = "/"
                    calculdeux.resultat3.Text = "/"
                    calculdeux.resultat3.Enabled = False
                End If
                ' The total is disabled only when both optional rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calculdeux.total.Text = "/"
                    calculdeux.total.Enabled = False
                End If
                ' Multiple-prefix labels follow the same rule as in the first window: rows 1
                ' always, rows 2 and 3 only if present.
                If chiffremultiple = 1 Then
                    calculdeux.m1.Text = nombrechiffre & " x"
                    calculdeux.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdeux.m3.Text = nombrechiffre & " x"
                        calculdeux.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculdeux.m5.Text = nombrechiffre & " x"
                        calculdeux.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

            '########################################################################################################################
            If trg1 = 0 And trg2 = 0 Then
                ' Third placement, tried only when neither horizontal placement matched:
                ' triangle15_3 is set 53 px above a placed piece.
                For a = 1 To 61
                    For b = 2 To 6 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                    ' The piece below touches triangle15_3 on its "h" side, so
                                    ' that colour is checked.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The sum Top − ctrl.Top + 53 is the distance from the slot
                                    ' above the neighbour. For example, a neighbour at Top 300,
                                    ' Left 200 and a drop at Top 250, Left 205 give 3 and 5, so
                                    ' the piece snaps to Top 247, Left 200.
                                    If triangle15_3.Top - ctrl.Top + 53 <= 10 And triangle15_3.Top - ctrl.Top + 53 >= -10 And triangle15_3.Left - ctrl.Left <= 10 And triangle15_3.Left - ctrl.Left >= -10 Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            chiffrage()
                                            ' The "h" number of the piece below becomes row 1,
                                            ' paired with chiffre1b.
                                            chiffre2h = chiffreh
                                            triangle15_3.Top = ctrl.Top - 53
                                            triangle15_3.Left = ctrl.Left
                                            triangle15_3.Enabled = False
                                            ' A set trg3 selects this placement's window and
                                            ' counts the drop.
                                            trg3 = 1
                                        Else
                                            ' A colour mismatch sends the piece home with no
                                            ' window and no count.
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                '**********************************************************************************************************************************
                If trg3 = 1 Then
                    ' With the piece locked above, this looks for a placed neighbour 30 px to its
                    ' left.
                    For c = 1 To 61
                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then

                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                ' Stored for row 2, where it is paired with
                                                ' chiffre1g.
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                ' Rollback: home position, re-enabled, handler ends.
                                                triangle15_3.Top = triangle15_2.Top
                                                triangle15_3.Left = triangle15_2.Left
                                                triangle15_3.Enabled = True
                                                Exit Sub
                                            End If
                                        End If

                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                '**************************************************************************************************************************
                If trg3 = 1 Then
                    ' The same locked position is checked for a placed neighbour 30 px to its
                    ' right.
                    For f = 1 To 61
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle15_3.Left + 30 = ctrl3.Left And triangle15_3.Top = ctrl3.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                                chiffrage()
                                                ' trd3 is shared with the left-hand check, so a
                                                ' match on either side marks row 2 as present.
                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                ' A clash on the right side undoes the whole drop.
                                                triangle15_3.Top = triangle15_2.Top
                                                triangle15_3.Left = triangle15_2.Left
                                                triangle15_3.Enabled = True
                                                Exit Sub
                                            End If
                                        End If

                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                '****************************************************************************************************************
                For h = 1 To 61
                    ' Overlap check for the third placement, the same exact-slot test used after
                    ' the other two placements.
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                        triangle15_3.Enabled = True
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                '****************************************************************************************************************
                If trg3 = 1 Then
                    ' A new calculseul window for the above placement.
                    Dim calcultrois As New calculseul
                    calcultrois.Show()
                    If operation = 1 Then
                        ' Row 1 pairs the "h" number of the piece below with chiffre1b.
                        calcultrois.chiffre1.Text = chiffre2h
                        calcultrois.chiffre2.Text = chiffre1b
                        calcultrois.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' The greater of the two row-1 operands leads the subtraction.
                        If chiffre2h > chiffre1b Then
                            calcultrois.chiffre1.Text = chiffre2h
                            calcultrois.chiffre2.Text = chiffre1b
                        Else
                            calcultrois.chiffre1.Text = chiffre1b
                            calcultrois.chiffre2.Text = chiffre2h
                        End If
                        calcultrois.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        ' A random order for the row-1 multiplication.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultrois.chiffre1.Text = chiffre2h
                            calcultrois.chiffre2.Text = chiffre1b
                        Else
                            calcultrois.chiffre1.Text = chiffre1b
                            calcultrois.chiffre2.Text = chiffre2h
                        End If
                        calcultrois.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division shows the operand that compares greater first.
                            If chiffre2h > chiffre1b Then
                                calcultrois.chiffre1.Text = chiffre2h
                                calcultrois.chiffre2.Text = chiffre1b
                            Else
                                calcultrois.chiffre1.Text = chiffre1b
                                calcultrois.chiffre2.Text = chiffre2h
                            End If
                            calcultrois.signe1.Text = ":"
                        End If
                    End If
                    ' Row 2 shows chiffre3d with chiffre1g whenever trd3 is set.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            calcultrois.chiffre3.Text = chiffre3d
                            calcultrois.chiffre4.Text = chiffre1g
                            calcultrois.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            ' The greater row-2 operand leads the subtraction.
                            If chiffre3d > chiffre1g Then
                                calcultrois.chiffre3.Text = chiffre3d
                                calcultrois.chiffre4.Text = chiffre1g
                            Else
                                calcultrois.chiffre3.Text = chiffre1g
                                calcultrois.chiffre4.Text = chiffre3d
                            End If
                            calcultrois.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            ' An independent random draw for the row-2 multiplication order.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcultrois.chiffre3.Text = chiffre3d
                                calcultrois.chiffre4.Text = chiffre1g
                            Else
                                calcultrois.chiffre3.Text = chiffre1g
                                calcultrois.chiffre4.Text = chiffre3d
                            End If
                            calcultrois.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3d > chiffre1g Then
                                    calcultrois.chiffre3.Text = chiffre3d
                                    calcultrois.chiffre4.Text = chiffre1g
                                Else
                                    calcultrois.chiffre3.Text = chiffre1g
                                    calcultrois.chiffre4.Text = chiffre3d
                                End If
                                calcultrois.signe2.Text = ":"
                            End If
                        End If
                    End If
                    If trh3 = 1 Then
                        If operation = 1 Then
                            calcultrois.chiffre5.Text = chiffre4h
                            calcultrois.chiffre6.Text = chiffre1b
                            calcultrois.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcultrois.chiffre5.Text = chiffre4h
                                calcultrois.chiffre6.Text = chiffre1b
                            Else
                                calcultrois.chiffre5.Text = chiffre1b
                                calcultrois.chiffre6.Text = chiffre4h
                            End If
                            calcultrois.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcultrois.chiffre5.Text = chiffre4h
                                calcultrois.chiffre6.Text = chiffre1b
                            Else
                                calcultrois.chiffre5.Text = chiffre1b
                                calcultrois.chiffre6.Text = chiffre4h
                            End If
                            calcultrois.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcultrois.chiffre5.Text = chiffre4h
                                    calcultrois.chiffre6.Text = chiffre1b
                                Else
                                    calcultrois.chiffre5.Text = chiffre1b
                                    calcultrois.chiffre6.Text = chiffre4h
                                End If
                                calcultrois.signe3.Text = ":"
                            End If
                        End If
                    End If
                    ' Without row 2 the window shows "/" there, and its answer box is disabled.
                    If trd3 = 0 Then
                        calcultrois.chiffre3.Text = "/"
                        calcultrois.chiffre4.Text = "/"
                        calcultrois.resultat2.Text = "/"
                        calcultrois.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcultrois.chiffre5.Text = "/"
                        calcultrois.chiffre6.Text = "/"
                        calcultrois.resultat3.Text = "/"
                        calcultrois.resultat3.Enabled = False
                    End If
                    ' The total is disabled only when both optional rows are placeholders.
                    If trd3 = 0 And trh3 = 0 Then
                        calcultrois.total.Text = "/"
                        calcultrois.total.Enabled = False
                    End If
                    ' Prefix labels are applied to the rows that hold operands, as in the other
                    ' two windows.
                    If chiffremultiple = 1 Then
                        calcultrois.m1.Text = nombrechiffre & " x"
                        calcultrois.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcultrois.m3.Text = nombrechiffre & " x"
                            calcultrois.m4.Text = nombrechiffre & " x"
                        End If

                        If trh3 = 1 Then
                            calcultrois.m5.Text = nombrechiffre & " x"
                            calcultrois.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If

                '#####################
            End If
        End If
        ' compteur 
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per accepted drop, whichever placement succeeded and
            ' however many rows the window has.
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total of accepted drops.
            compteur.text = compteurtriangle
        End If
        ' No placement matched at all, so the piece goes back to triangle15_2's position. It was
        ' never disabled on this path, so its Enabled state is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_3.Top = triangle15_2.Top
            triangle15_3.Left = triangle15_2.Left
        End If
    End Sub
End Class
