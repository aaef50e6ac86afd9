' Snaps a dragged triangle piece in Panel1 onto pieces already placed there when the mouse is
' released, then turns the join it finds into an arithmetic exercise in a new calculseul window.
' The handler makes up to three placement attempts in a fixed order. Each attempt has a
' tolerance-based snap scan, two exact-position neighbour scans, an overlap scan and an exercise
' fill. It works through state declared outside this sub: couleur1 and chiffre are set before
' couleur_triangle and chiffrage are called, and couleur, chiffred, chiffreg and chiffreh are read
' right after those calls. Values set elsewhere (operation, chiffremultiple, nombrechiffre,
' compteurtriangle) decide how the exercise looks and how joins are counted.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Handles the release of piece triangle22_5. A right-button release swaps it for triangle22_6.
    ''' Every other release then tries to join the piece to a placed piece: first on that piece's
    ''' right, then on its left, then above it. It opens one calculseul exercise for the first join
    ''' that holds. Any colour mismatch or overlap sends the piece back to where triangle22_2 stands
    ''' and leaves the sub.
    ''' </summary>
    Private Sub triangle22_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_5.MouseUpEvent
        ' Button 2 is the right button. The handler leaves here, so the placement checks below do
        ' not run for triangle22_5 after the swap.
        If e.button = 2 Then
            ' The swap hides this piece without moving it or changing Enabled, so its position and
            ' placement state stay as they were.
            triangle22_5.Visible = False
            triangle22_6.Visible = True
            ' triangle22_6 is not moved here, so it appears at its own current Top and Left.
            ' BringToFront keeps it drawn above the other pieces in the panel.
            triangle22_6.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release of any other button except 2 still runs every
        ' placement check below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are declared outside this sub and keep their values between releases, so all
        ' nine are zeroed first. Without this, a join found on an earlier release would make the
        ' later If blocks open an exercise or bump the counter now. trgN is set by attempt N's
        ' snap, trdN by a same-row neighbour and trhN by a vertical neighbour; together they
        ' decide which exercise rows are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this piece, each set against a neighbour's value in one
        ' exercise row. chiffre1g is paired with a value read from the piece on its left,
        ' chiffre1d with one from the piece on its right, and chiffre1b with one read under a
        ' vertical h key.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5
        ' Scans the names triangle1_2 to triangle61_6, even suffixes 2, 4 and 6 only: 61 × 3 = 183
        ' names. Each name is found by walking every control in Panel1, because pieces are matched
        ' by Name. The loop does not stop after a snap, so later candidates are compared against
        ' the piece's new, already snapped position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled pieces are treated as placed, matching how a snap below
                        ' disables triangle22_5. The Top limit keeps out any piece whose Top is
                        ' not above socle1.Top minus one piece height. Only the snap scans apply
                        ' that limit; the neighbour scans that follow do not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and 12
                            ' only caps the length. For a control named triangle14_4 the key
                            ' becomes coul14_4d. The d suffix is used because triangle22_5 would
                            ' sit on that piece's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because the test that follows
                            ' reads couleur. Every scan in this handler repeats the same pairing
                            ' with its own key.
                            couleur_triangle()
                            ' Tolerance window of ±10 pixels on both axes around the spot 30
                            ' pixels right of ctrl. Example: ctrl at Left 100, Top 200 and the
                            ' piece released at Left 137, Top 195 give 137 − 130 = 7 and 195 − 200
                            ' = −5, both inside, so the piece snaps to Left 130, Top 200.
                            If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left + 30) <= 10 And triangle22_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 3 and 4 accept a join on this side. Any
                                ' other value from a piece within reach rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    'triangle entre
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key as couleur1, and this row's value
                                    ' is read from chiffred after the call. chiffre2d is later set
                                    ' against chiffre1g in the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets lets the neighbour and overlap
                                    ' scans below use strict equality instead of a tolerance
                                    ' window.
                                    triangle22_5.Top = ctrl.Top
                                    triangle22_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle22_5 as placed. From now on it
                                    ' matches Enabled = False tests itself, which is why the
                                    ' overlap scan excludes its own name.
                                    triangle22_5.Enabled = False
                                    ' trg1 = 1 turns on the two neighbour scans and the exercise
                                    ' for this attempt, and it stops the left and above attempts
                                    ' from running.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch ends the release at once. No other side is
                                    ' tried, even if a different placed piece could have accepted
                                    ' the join.
                                    triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                    triangle22_5.Left = triangle22_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped to the right of ctrl, this scan looks for a placed even-suffix
        ' piece exactly 30 pixels further right on the same row. That neighbour's g key is read
        ' because its left side faces triangle22_5.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because triangle22_5 has just been
                                ' snapped. A piece one pixel off is simply ignored, not rejected.
                                If triangle22_5.Left + 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                    ' Values 1 and 4 accept on this side. A mismatch here also
                                    ' sets Enabled back to True, undoing the disable from the snap
                                    ' so the piece can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is set against chiffre1d in the second
                                        ' exercise row, and trd1 makes that row appear.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                        triangle22_5.Left = triangle22_2.Left
                                        triangle22_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels lower in the same column, read with its h
        ' key. Every vertical offset in this handler is 53, just as every horizontal one is 30.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then
                                    ' Values 2 and 4 accept a vertical join. Any other value sends
                                    ' the piece back and re-enables it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row in every attempt that sets
                                        ' its vertical flag, and it is set against chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                        triangle22_5.Left = triangle22_2.Left
                                        triangle22_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against odd-suffix pieces (1, 3, 5): any placed one at exactly the same
        ' Top and Left sends triangle22_5 back and re-enables it. It also runs when trg1 is 0; the
        ' piece has then not moved, so only an exact match at the release position triggers it,
        ' and the release ends before the left attempt.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The own-name test is needed because the snap has already disabled
                            ' triangle22_5, so it would otherwise match itself and always be
                            ' rejected.
                            If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                triangle22_5.Enabled = True
                                triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                triangle22_5.Left = triangle22_2.Left
                                triangle22_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul is created on every successful right join, and its fields are filled
        ' after Show is called.
        If trg1 = 1 Then
            Dim calculseulinstance As calculseul
            calculseulinstance = New calculseul
            calculseulinstance.Show()
            ' For operation 1 the neighbour's value always comes first. Example: chiffre2d = 4
            ' with chiffre1g = 2 shows 4 + 2.
            If operation = 1 Then
                calculseulinstance.chiffre1.Text = chiffre2d
                calculseulinstance.chiffre2.Text = chiffre1g
                calculseulinstance.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 1 against
                ' chiffre1g = 2 fails the test, so the Else branch shows 2 − 1. Equal values also
                ' take the Else branch, which displays the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseulinstance.chiffre1.Text = chiffre2d
                    calculseulinstance.chiffre2.Text = chiffre1g
                Else
                    calculseulinstance.chiffre1.Text = chiffre1g
                    calculseulinstance.chiffre2.Text = chiffre2d
                End If
                calculseulinstance.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 with even odds. Example: Rnd = 0.73 gives Int(2.46)
                ' = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseulinstance.chiffre1.Text = chiffre2d
                    calculseulinstance.chiffre2.Text = chiffre1g
                Else
                    calculseulinstance.chiffre1.Text = chiffre1g
                    calculseulinstance.chiffre2.Text = chiffre2d
                End If
                calculseulinstance.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calculseulinstance.chiffre1.Text = chiffre2d
                    calculseulinstance.chiffre2.Text = chiffre1g
                Else
                    calculseulinstance.chiffre1.Text = chiffre1g
                    calculseulinstance.chiffre2.Text = chiffre2d
                End If
                calculseulinstance.signe1.Text = ":"
            End If
            ' The second row sets the right-hand neighbour's chiffre3g against chiffre1d, using
            ' the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseulinstance.chiffre3.Text = chiffre3g
                    calculseulinstance.chiffre4.Text = chiffre1d
                    calculseulinstance.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseulinstance.chiffre3.Text = chiffre3g
                        calculseulinstance.chiffre4.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre3.Text = chiffre1d
                        calculseulinstance.chiffre4.Text = chiffre3g
                    End If
                    calculseulinstance.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseulinstance.chiffre3.Text = chiffre3g
                        calculseulinstance.chiffre4.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre3.Text = chiffre1d
                        calculseulinstance.chiffre4.Text = chiffre3g
                    End If
                    calculseulinstance.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseulinstance.chiffre3.Text = chiffre3g
                        calculseulinstance.chiffre4.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre3.Text = chiffre1d
                        calculseulinstance.chiffre4.Text = chiffre3g
                    End If
                    calculseulinstance.signe2.Text = ":"
                End If
            End If
            ' The third row sets the lower neighbour's chiffre4h against chiffre1b, again with the
            ' same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseulinstance.chiffre5.Text = chiffre4h
                    calculseulinstance.chiffre6.Text = chiffre1b
                    calculseulinstance.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseulinstance.chiffre5.Text = chiffre4h
                        calculseulinstance.chiffre6.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre5.Text = chiffre1b
                        calculseulinstance.chiffre6.Text = chiffre4h
                    End If
                    calculseulinstance.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseulinstance.chiffre5.Text = chiffre4h
                        calculseulinstance.chiffre6.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre5.Text = chiffre1b
                        calculseulinstance.chiffre6.Text = chiffre4h
                    End If
                    calculseulinstance.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseulinstance.chiffre5.Text = chiffre4h
                        calculseulinstance.chiffre6.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre5.Text = chiffre1b
                        calculseulinstance.chiffre6.Text = chiffre4h
                    End If
                    calculseulinstance.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is blanked with "/" and its answer box disabled, so only
            ' rows backed by a real join ask for an answer.
            If trd1 = 0 Then
                calculseulinstance.chiffre3.Text = "/"
                calculseulinstance.chiffre4.Text = "/"
                calculseulinstance.resultat2.Text = "/"
                calculseulinstance.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseulinstance.chiffre5.Text = "/"
                calculseulinstance.chiffre6.Text = "/"
                calculseulinstance.resultat3.Text = "/"
                calculseulinstance.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are absent, leaving a one-row exercise
            ' with no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseulinstance.total.Text = "/"
                calculseulinstance.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each value in a filled row gets a label of nombrechiffre
            ' followed by " x". m1 and m2 always belong to the first row; m3 to m6 are set only
            ' for rows that were filled.
            If chiffremultiple = 1 Then
                calculseulinstance.m1.Text = nombrechiffre & " x"
                calculseulinstance.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseulinstance.m3.Text = nombrechiffre & " x"
                    calculseulinstance.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseulinstance.m5.Text = nombrechiffre & " x"
                    calculseulinstance.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left attempt runs only when the right join did not snap. It mirrors the first
        ' attempt with ctrl on the right: the piece snaps to ctrl.Left − 30, and ctrl's g key is
        ' read with values 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and the piece at Left 165,
                                ' Top 108 give 165 − 170 = −5 and 108 − 100 = 8, both within 10,
                                ' so the piece snaps to Left 170, Top 100.
                                If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left - 30) <= 10 And triangle22_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        'triangle entre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_5.Top = ctrl.Top
                                        triangle22_5.Left = ctrl.Left - 30
                                        triangle22_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left join and this sub never
                                        ' clears it, so it stays 1 through later right or above
                                        ' joins.
                                        gauche = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The same-row neighbour is now on the left, exactly 30 pixels lower in Left. It is
            ' read with its d key and accepted for couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same downward scan as in the first attempt. trh2 fills the third row from chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check, run after the left attempt. If trg2 is still 0 the piece was not
            ' moved, so only an exact match at the release position sends it back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the exercise for a left join, the first row sets chiffre2g, read from the piece
            ' on the right, against chiffre1d.
            If trg2 = 1 Then
                Dim calculseulinstance As calculseul
                calculseulinstance = New calculseul
                calculseulinstance.Show()
                If operation = 1 Then
                    calculseulinstance.chiffre1.Text = chiffre2g
                    calculseulinstance.chiffre2.Text = chiffre1d
                    calculseulinstance.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseulinstance.chiffre1.Text = chiffre2g
                        calculseulinstance.chiffre2.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1d
                        calculseulinstance.chiffre2.Text = chiffre2g
                    End If
                    calculseulinstance.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseulinstance.chiffre1.Text = chiffre2g
                        calculseulinstance.chiffre2.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1d
                        calculseulinstance.chiffre2.Text = chiffre2g
                    End If
                    calculseulinstance.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseulinstance.chiffre1.Text = chiffre2g
                        calculseulinstance.chiffre2.Text = chiffre1d
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1d
                        calculseulinstance.chiffre2.Text = chiffre2g
                    End If
                    calculseulinstance.signe1.Text = ":"
                End If
                ' The second row here sets the left neighbour's chiffre3d against chiffre1g, with
                ' the same ordering rules per operation.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseulinstance.chiffre3.Text = chiffre3d
                        calculseulinstance.chiffre4.Text = chiffre1g
                        calculseulinstance.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseulinstance.chiffre5.Text = chiffre4h
                        calculseulinstance.chiffre6.Text = chiffre1b
                        calculseulinstance.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour in this attempt are blanked and disabled, as in the
                ' first attempt.
                If trd2 = 0 Then
                    calculseulinstance.chiffre3.Text = "/"
                    calculseulinstance.chiffre4.Text = "/"
                    calculseulinstance.resultat2.Text = "/"
                    calculseulinstance.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulinstance.chiffre5.Text = "/"
                    calculseulinstance.chiffre6.Text = "/"
                    calculseulinstance.resultat3.Text = "/"
                    calculseulinstance.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulinstance.total.Text = "/"
                    calculseulinstance.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseulinstance.m1.Text = nombrechiffre & " x"
                    calculseulinstance.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseulinstance.m3.Text = nombrechiffre & " x"
                        calculseulinstance.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulinstance.m5.Text = nombrechiffre & " x"
                        calculseulinstance.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The above attempt runs only when neither horizontal attempt snapped. The piece is tested
        ' against the spot 53 pixels above each placed even-suffix piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top − ctrl.Top + 53 measures the distance from the spot directly
                                ' above ctrl. Example: ctrl at Top 300, Left 80 and the piece at
                                ' Top 250, Left 84 give 250 − 300 + 53 = 3 and 84 − 80 = 4, so it
                                ' snaps to Top 247, Left 80.
                                If triangle22_5.Top - ctrl.Top + 53 <= 10 And triangle22_5.Top - ctrl.Top + 53 >= -10 And triangle22_5.Left - (ctrl.Left) <= 10 And triangle22_5.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower piece's h value becomes the first-row value,
                                        ' and chiffre1b is its partner.
                                        chiffre2h = chiffreh
                                        triangle22_5.Top = ctrl.Top - 53
                                        triangle22_5.Left = ctrl.Left
                                        triangle22_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                        triangle22_5.Left = triangle22_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now above ctrl, this scan and the next look for same-row neighbours.
            ' This one checks the left side (d key, values 3 or 4); the next checks the right side
            ' (g key, values 1 or 4). Both set trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_5.Left + 30 = ctrl3.Left And triangle22_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                            triangle22_5.Left = triangle22_2.Left
                                            triangle22_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Last overlap check. A match here sends the piece back after the above snap, and
            ' nothing is counted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top 'retour au bercail
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the exercise for an above join, the first row sets chiffre2h, read from the piece
            ' below, against chiffre1b.
            If trg3 = 1 Then
                Dim calculseulinstance As calculseul
                calculseulinstance = New calculseul
                calculseulinstance.Show()
                If operation = 1 Then
                    calculseulinstance.chiffre1.Text = chiffre2h
                    calculseulinstance.chiffre2.Text = chiffre1b
                    calculseulinstance.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseulinstance.chiffre1.Text = chiffre2h
                        calculseulinstance.chiffre2.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1b
                        calculseulinstance.chiffre2.Text = chiffre2h
                    End If
                    calculseulinstance.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseulinstance.chiffre1.Text = chiffre2h
                        calculseulinstance.chiffre2.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1b
                        calculseulinstance.chiffre2.Text = chiffre2h
                    End If
                    calculseulinstance.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseulinstance.chiffre1.Text = chiffre2h
                        calculseulinstance.chiffre2.Text = chiffre1b
                    Else
                        calculseulinstance.chiffre1.Text = chiffre1b
                        calculseulinstance.chiffre2.Text = chiffre2h
                    End If
                    calculseulinstance.signe1.Text = ":"
                End If
                ' The second row sets chiffre3d against chiffre1g, with the same ordering rules
                ' per operation.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulinstance.chiffre3.Text = chiffre3d
                        calculseulinstance.chiffre4.Text = chiffre1g
                        calculseulinstance.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseulinstance.chiffre3.Text = chiffre3d
                            calculseulinstance.chiffre4.Text = chiffre1g
                        Else
                            calculseulinstance.chiffre3.Text = chiffre1g
                            calculseulinstance.chiffre4.Text = chiffre3d
                        End If
                        calculseulinstance.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulinstance.chiffre5.Text = chiffre4h
                        calculseulinstance.chiffre6.Text = chiffre1b
                        calculseulinstance.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseulinstance.chiffre5.Text = chiffre4h
                            calculseulinstance.chiffre6.Text = chiffre1b
                        Else
                            calculseulinstance.chiffre5.Text = chiffre1b
                            calculseulinstance.chiffre6.Text = chiffre4h
                        End If
                        calculseulinstance.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled. total is disabled only when neither extra
                ' row is filled.
                If trd3 = 0 Then
                    calculseulinstance.chiffre3.Text = "/"
                    calculseulinstance.chiffre4.Text = "/"
                    calculseulinstance.resultat2.Text = "/"
                    calculseulinstance.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulinstance.chiffre5.Text = "/"
                    calculseulinstance.chiffre6.Text = "/"
                    calculseulinstance.resultat3.Text = "/"
                    calculseulinstance.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulinstance.total.Text = "/"
                    calculseulinstance.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseulinstance.m1.Text = nombrechiffre & " x"
                    calculseulinstance.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseulinstance.m3.Text = nombrechiffre & " x"
                        calculseulinstance.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulinstance.m5.Text = nombrechiffre & " x"
                        calculseulinstance.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The three attempts exclude each other, so at most one join is counted per release.
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No attempt snapped, so the piece goes back to triangle22_2's Top and Left. Enabled is
        ' not changed because no snap disabled it during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_5.Top = triangle22_2.Top 'retour au bercail
            triangle22_5.Left = triangle22_2.Left
        End If

    End Sub
End Class
