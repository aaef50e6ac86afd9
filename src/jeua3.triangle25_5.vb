' Handles the release of the dragged piece triangle25_5 by trying to lock it against a piece
' already placed on Panel1. It tests for a partner on the left first, then on the right, then
' below, and keeps the first side that produces a snap. After a snap, further scans look for extra
' partners at fixed pixel offsets. Each partner's colour code and value come from couleur_triangle
' and chiffrage, which exchange data with this handler only through Module2 fields such as
' couleur1, couleur, chiffre, chiffreg, chiffred and chiffreh. The trg, trd and trh flags in
' Module2 record which pairings succeeded and decide which rows of a new calculseul window get
' operands and a sign, chosen by Module2.operation. A colour mismatch or an overlap sends the
' piece back to where triangle25_2 stands and ends the handler before the counter is raised.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Raised by the AxTransPicture control when a mouse button is released over triangle25_5.
    ''' e.button carries the button as a number, tested below as 1 and 2. The whole placement pass
    ''' below runs for every button value except 2.
    ''' </summary>
    Private Sub triangle25_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_5.MouseUpEvent
        ' A right release swaps this piece for triangle25_6 and returns at once, so no flag is
        ' reset, no scan runs and the counter keeps its value.
        If e.button = 2 Then                  'BOUTON SOURIS DROIT
            triangle25_5.Visible = False      'ON REND INVISIBLE FIGURE
            triangle25_6.Visible = True       'ON REND VISIBLE LE DERNIER SOCLE
            triangle25_6.BringToFront()       'ON LE MET AU PREMIER PLAN
            Exit Sub
        End If
        ' Clearing the form's _mouseDown field ends the drag for the left button. Any other button
        ' value that is not 2 skips this step but still goes through the placement pass.
        If e.button = 1 Then                  'on relâche bouton souris gauche
            _mouseDown = False
        End If

        'LE CHIFFRE GAUCHE

        Module2.trg1 = 0
        ' Together with trg1 above, all nine Module2 pairing flags are cleared on each release.
        ' The branches and calculseul rows below are chosen only from these flags, so values left
        ' over from the previous drop would otherwise carry into this one.
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' The piece's own three values are fixed here. Below, chiffre1g is paired with a
        ' neighbour's chiffre2d or chiffre3d, chiffre1d with chiffre2g or chiffre3g, and chiffre1b
        ' with chiffre2h or chiffre4h.
        Module2.chiffre1g = 4
        Module2.chiffre1d = 9
        Module2.chiffre1b = 9

        'TRIANGLES SUPERIEURS - CHIFFRE GAUCHE

        For Module2.a = 1 To 61 Step 1
            ' Scans the 61 x 3 names whose suffix is even (_2, _4, _6), 183 candidates in all, and
            ' each name costs a full pass over Panel1.Controls. The counters a and b, and the
            ' enumerated control, are Module2 fields, so couleur_triangle and chiffrage, called
            ' inside the loop, must leave them untouched for the scan to stay on course.
            For Module2.b = 2 To 6 Step 2
                ' For a = 24 and b = 4 the name is triangle24_4. A name with no matching control
                ' is never found by the inner loop and costs only the pass.
                Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                For Each Module2.ctrl In Me.Panel1.Controls
                    ' Pieces are matched by Name, so renaming a control in the designer removes it
                    ' from every scan in this handler.
                    If Module2.ctrl.Name = Module2.triangle Then

                        ' A disabled control counts as a placed piece. The Top test also keeps
                        ' only pieces whose top edge lies more than one triangle1_1 height above
                        ' the top of socle1, so lower pieces cannot be the first partner.
                        If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then

                            'on veut connaitre la couleur (coloriage triangle)

                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                            ' The key on the line above cuts the name after its eight-letter
                            ' prefix: Mid from position 9 turns triangle24_4 into 24_4, giving
                            ' coul24_4d. couleur_triangle runs for every placed candidate, even
                            ' distant ones, but Module2.couleur is read only in the same
                            ' iteration, right after the call made for this control.
                            Call couleur_triangle()

                            ' The snap tolerance is ten pixels each way, with the piece expected
                            ' 30 pixels right of the partner. Example: with the partner at Top
                            ' 200, Left 100, a drop at Top 205, Left 137 gives differences of 5
                            ' and 137 - 130 = 7. Both are in range, so the piece snaps.
                            If triangle25_5.Top - Module2.ctrl.Top <= 10 And triangle25_5.Top - Module2.ctrl.Top >= -10 And triangle25_5.Left - (Module2.ctrl.Left + 30) <= 10 And triangle25_5.Left - (Module2.ctrl.Left + 30) >= -10 Then

                                ' Only couleur codes 3 and 4 are accepted for this pairing; any
                                ' other code rejects the drop.
                                If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                    'on veut connaitre la couleur (chiffrage triangle)

                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key through Module2.chiffre on
                                    ' the line above, and for a key ending in d its value is then
                                    ' read from Module2.chiffred.
                                    Call chiffrage()

                                    ' chiffre2d becomes row one's first operand. If several
                                    ' partners pass the test in one scan, each overwrites it and
                                    ' the last one found wins.
                                    Module2.chiffre2d = Module2.chiffred

                                    ' The piece is moved exactly onto the grid point, level with
                                    ' the partner and 30 pixels to its right. Later scans compare
                                    ' positions with = rather than a tolerance, so they rely on
                                    ' this exact placement.
                                    triangle25_5.Top = Module2.ctrl.Top
                                    triangle25_5.Left = Module2.ctrl.Left + 30
                                    ' Once disabled, the piece passes the Enabled = False test
                                    ' that every scan here uses to recognise placed pieces.
                                    triangle25_5.Enabled = False
                                    ' trg1 = 1 allows the two further partner scans, the
                                    ' calculseul window and the counter, and it keeps the right
                                    ' and top branches from running.
                                    Module2.trg1 = 1

                                Else
                                    ' On a wrong colour the piece returns to where triangle25_2
                                    ' stands and the handler ends, so no window opens and the
                                    ' counter does not change.
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next

        'TRIANGLES INFERIEURS - CHIFFRE GAUCHE

        If Module2.trg1 = 1 Then 'si trg1=1 on continue sinon triangle reste vert
            ' Second partner: a placed even-suffix piece sitting exactly 30 pixels right of the
            ' snapped piece, at the same Top. Unlike the first scan, no height limit applies.
            For Module2.c = 1 To 61 Step 1
                For Module2.d = 2 To 6 Step 2
                    Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                    For Each Module2.ctrl2 In Me.Panel1.Controls
                        If Module2.ctrl2.Name = Module2.triangle2 Then

                            If Module2.ctrl2.Enabled = False Then

                                'on veut connaitre la couleur (coloriage triangle)

                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                ' The key for this partner ends in g instead of d, for example
                                ' coul24_6g for triangle24_6, and its value is later read from
                                ' chiffreg.
                                Call couleur_triangle()

                                ' This is an exact match with no tolerance. With the piece snapped
                                ' at Left 130, Top 200, only a piece at Left 160, Top 200
                                ' qualifies.
                                If triangle25_5.Left + 30 = Module2.ctrl2.Left And triangle25_5.Top = Module2.ctrl2.Top Then
                                    ' For this partner, codes 1 and 4 are accepted.
                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                        'on veut connaitre la couleur (chiffrage triangle)

                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        ' chiffre3g becomes row two's first operand, paired with
                                        ' chiffre1d, and trd1 turns that row on.
                                        Module2.chiffre3g = Module2.chiffreg

                                        Module2.trd1 = 1

                                    Else
                                        ' A mismatch with the second partner also undoes the first
                                        ' snap. The piece goes back to the start spot and is
                                        ' enabled again, because it was disabled when it snapped.
                                        ' trg1 stays 1, but the handler exits before that flag is
                                        ' used.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        'TRIANGLE SUPERIEUR GAUCHE

        If Module2.trg1 = 1 Then

            ' Third partner: a placed even-suffix piece directly below, with an h key and codes 2
            ' or 4.
            For Module2.f = 1 To 61 Step 1
                For Module2.g = 2 To 6 Step 2
                    Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                    For Each Module2.ctrl3 In Me.Panel1.Controls
                        If Module2.ctrl3.Name = Module2.triangle3 Then

                            If Module2.ctrl3.Enabled = False Then

                                'on veut connaitre la couleur (coloriage triangle)

                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The partner must share the Left and have a Top exactly 53
                                ' greater. With the piece at Top 200, Left 130, it must stand at
                                ' Top 253, Left 130.
                                If triangle25_5.Top + 53 = Module2.ctrl3.Top And triangle25_5.Left = Module2.ctrl3.Left Then
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                        'on veut connaitre la couleur (chiffrage triangle)

                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        ' chiffre4h feeds row three, paired with chiffre1b, and
                                        ' trh1 turns that row on.
                                        Module2.chiffre4h = Module2.chiffreh

                                        Module2.trh1 = 1

                                    Else
                                        ' This is the same undo as for the second partner: the
                                        ' piece goes back to the start spot, is enabled again, and
                                        ' the handler exits.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next
            Next

        End If

        'PERMUTATION

        For Module2.h = 1 To 61 Step 1

            ' Overlap check over the odd-suffix names (_1, _3, _5), the group that triangle25_5
            ' itself belongs to. It runs even when no snap happened, so a piece lying exactly on
            ' another placed odd piece is also sent back.
            For Module2.i = 1 To 5 Step 2

                Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                For Each Module2.ctrl4 In Me.Panel1.Controls
                    If Module2.ctrl4.Name = Module2.triangle4 Then

                        If Module2.ctrl4.Enabled = False Then

                            ' Exact equality of Top and Left means two odd pieces share a grid
                            ' point. The name test stops triangle25_5, which is itself disabled
                            ' after a snap, from matching itself.
                            If triangle25_5.Top = Module2.ctrl4.Top And triangle25_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle25_5" Then

                                triangle25_5.Enabled = True 'triangle reste vert (mouvement pemis par angle neutre)
                                triangle25_5.Top = triangle25_2.Top 'triangle25_5=vert, triangle25_2=situation départ
                                triangle25_5.Left = triangle25_2.Left
                                triangle25_5.Enabled = True
                                ' Leaving here skips the calculseul window and the counter, even
                                ' if trg1 is already 1.
                                Exit Sub

                            End If

                        End If

                    End If
                Next

            Next

        Next

        'CALCUL

        If Module2.trg1 = 1 Then 'il faut que le triangle vert soit au-dessous d'un triangle blanc

            ' A new calculseul form is created on each accepted drop, so every placement opens its
            ' own window.
            Dim operation As New calculseul

            ' Show returns without waiting, so the fields below are filled while the window is
            ' already visible.
            operation.Show()

            ' Module2.operation picks the sign: 1 writes +, 2 writes -, 3 writes x and 4 writes :.
            ' Any other value leaves the operand and sign fields as the form was built.
            If Module2.operation = 1 Then

                operation.chiffre1.Text = Module2.chiffre2d
                operation.chiffre2.Text = Module2.chiffre1g
                operation.signe1.Text = "+"

            ElseIf Module2.operation = 2 Then

                ' For - the larger value goes first. chiffre1g is always 4, so chiffre2d = 7 gives
                ' 7 - 4 and chiffre2d = 3 gives 4 - 3; equal values give the same row either way.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    operation.chiffre1.Text = Module2.chiffre2d
                    operation.chiffre2.Text = Module2.chiffre1g
                Else
                    operation.chiffre1.Text = Module2.chiffre1g
                    operation.chiffre2.Text = Module2.chiffre2d
                End If

                operation.signe1.Text = "-"

            ElseIf Module2.operation = 3 Then
                ' Randomize reseeds from the system timer. 2 * Rnd() lies in [0, 2), so Int((2 *
                ' Rnd()) + 1) is 1 or 2 with even odds, and that result picks the order of the two
                ' factors.
                Randomize()
                Module2.mul = Int((2 * Rnd()) + 1)

                If Module2.mul = 1 Then
                    operation.chiffre1.Text = Module2.chiffre2d
                    operation.chiffre2.Text = Module2.chiffre1g
                Else
                    operation.chiffre1.Text = Module2.chiffre1g
                    operation.chiffre2.Text = Module2.chiffre2d
                End If

                operation.signe1.Text = "x"

            ElseIf Module2.operation = 4 Then

                ' Division follows the subtraction rule and puts the larger value first.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    operation.chiffre1.Text = Module2.chiffre2d
                    operation.chiffre2.Text = Module2.chiffre1g
                Else
                    operation.chiffre1.Text = Module2.chiffre1g
                    operation.chiffre2.Text = Module2.chiffre2d
                End If

                operation.signe1.Text = ":"

            End If

            ' Row two is filled only when the second partner was found.
            If Module2.trd1 = 1 Then

                If Module2.operation = 1 Then
                    operation.chiffre3.Text = Module2.chiffre3g
                    operation.chiffre4.Text = Module2.chiffre1d
                    operation.signe2.Text = "+"

                ElseIf Module2.operation = 2 Then

                    If Module2.chiffre3g > Module2.chiffre1d Then
                        operation.chiffre3.Text = Module2.chiffre3g
                        operation.chiffre4.Text = Module2.chiffre1d
                    Else
                        operation.chiffre3.Text = Module2.chiffre1d
                        operation.chiffre4.Text = Module2.chiffre3g
                    End If
                    operation.signe2.Text = "-"

                ElseIf Module2.operation = 3 Then
                    ' Each multiplication row draws its own order, so rows one, two and three may
                    ' be flipped independently.
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then
                        operation.chiffre3.Text = Module2.chiffre3g
                        operation.chiffre4.Text = Module2.chiffre1d
                    Else
                        operation.chiffre3.Text = Module2.chiffre1d
                        operation.chiffre4.Text = Module2.chiffre3g
                    End If

                    operation.signe2.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        operation.chiffre3.Text = Module2.chiffre3g
                        operation.chiffre4.Text = Module2.chiffre1d
                    Else
                        operation.chiffre3.Text = Module2.chiffre1d
                        operation.chiffre4.Text = Module2.chiffre3g
                    End If

                    operation.signe2.Text = ":"

                End If

            End If

            ' Row three is filled only when the partner below was found.
            If Module2.trh1 = 1 Then

                If Module2.operation = 1 Then
                    operation.chiffre5.Text = Module2.chiffre4h
                    operation.chiffre6.Text = Module2.chiffre1b
                    operation.signe3.Text = "+"

                ElseIf Module2.operation = 2 Then

                    If Module2.chiffre4h > Module2.chiffre1b Then
                        operation.chiffre5.Text = Module2.chiffre4h
                        operation.chiffre6.Text = Module2.chiffre1b
                    Else
                        operation.chiffre5.Text = Module2.chiffre1b
                        operation.chiffre6.Text = Module2.chiffre4h
                    End If

                    operation.signe3.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then
                        operation.chiffre5.Text = Module2.chiffre4h
                        operation.chiffre6.Text = Module2.chiffre1b
                    Else
                        operation.chiffre5.Text = Module2.chiffre1b
                        operation.chiffre6.Text = Module2.chiffre4h
                    End If

                    operation.signe3.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        operation.chiffre5.Text = Module2.chiffre4h
                        operation.chiffre6.Text = Module2.chiffre1b
                    Else
                        operation.chiffre5.Text = Module2.chiffre1b
                        operation.chiffre6.Text = Module2.chiffre4h
                    End If

                    operation.signe3.Text = ":"

                End If

            End If

            ' A row with no partner shows slashes and has its answer box disabled, so only
            ' existing rows can be answered.
            If Module2.trd1 = 0 Then
                operation.chiffre3.Text = "/"
                operation.chiffre4.Text = "/"
                operation.resultat2.Text = "/"
                operation.resultat2.Enabled = False
            End If

            If Module2.trh1 = 0 Then
                operation.chiffre5.Text = "/"
                operation.chiffre6.Text = "/"
                operation.resultat3.Text = "/"
                operation.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing; if one of them
            ' exists, it stays open.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                operation.total.Text = "/"
                operation.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x". m1 and
            ' m2 are always set, while m3 to m6 are set only for rows that exist.
            If Module2.chiffremultiple = 1 Then

                operation.m1.Text = Module2.nombrechiffre & " x"
                operation.m2.Text = Module2.nombrechiffre & " x"

                If Module2.trd1 = 1 Then
                    operation.m3.Text = Module2.nombrechiffre & " x"
                    operation.m4.Text = Module2.nombrechiffre & " x"
                End If

                If Module2.trh1 = 1 Then
                    operation.m5.Text = Module2.nombrechiffre & " x"
                    operation.m6.Text = Module2.nombrechiffre & " x"
                End If

            End If

        End If

        'CHIFFRE DROIT

        If Module2.trg1 = 0 Then

            ' Right-partner branch, tried only when no left partner was locked. It mirrors the
            ' left scan with the partner on the other side: the key ends in g, the piece is
            ' expected 30 pixels left of the partner, and codes 1 or 4 are accepted.
            For Module2.a = 1 To 61 Step 1
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                    For Each Module2.ctrl In Me.Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then

                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'on veut connaitre la couleur (coloriage triangle)

                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Example: with the partner at Top 200, Left 100, the target Left
                                ' is 70. A drop at Top 194, Left 78 gives differences of -6 and 8,
                                ' so the piece snaps.
                                If triangle25_5.Top - Module2.ctrl.Top <= 10 And triangle25_5.Top - Module2.ctrl.Top >= -10 And triangle25_5.Left - (Module2.ctrl.Left - 30) <= 10 And triangle25_5.Left - (Module2.ctrl.Left - 30) >= -10 Then

                                    If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                        'on veut connaitre la couleur (chiffrage triangle)

                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        ' chiffre2g becomes row one's first operand here, paired
                                        ' with chiffre1d.
                                        Module2.chiffre2g = Module2.chiffreg

                                        triangle25_5.Top = Module2.ctrl.Top
                                        triangle25_5.Left = Module2.ctrl.Left - 30
                                        triangle25_5.Enabled = False
                                        ' trg2 = 1 allows this branch's further scans, its window
                                        ' and the counter, and it keeps the top branch from
                                        ' running.
                                        Module2.trg2 = 1
                                        Module2.gauche = 1

                                    Else
                                        ' On a wrong colour the piece returns to the start spot
                                        ' and the handler ends, as in the left branch.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next
            Next

            'TRIANGLES INFERIEURS - CHIFFRE DROIT

            If Module2.trg2 = 1 Then 'si trg2=1 on continue sinon triangle reste vert

                ' Second partner for this branch: a placed piece exactly 30 pixels left of the
                ' snapped piece, read with a d key and codes 3 or 4 into chiffre3d for row two.
                For Module2.c = 1 To 61 Step 1
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                        For Each Module2.ctrl2 In Me.Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then

                                If Module2.ctrl2.Enabled = False Then

                                    'on veut connaitre la couleur (coloriage triangle)

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' With the piece at Left 70, Top 200, only a piece at Left 40,
                                    ' Top 200 qualifies.
                                    If triangle25_5.Left - 30 = Module2.ctrl2.Left And triangle25_5.Top = Module2.ctrl2.Top Then

                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                            'on veut connaitre la couleur (chiffrage triangle)

                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1

                                        Else
                                            ' This undoes the snap, re-enables the piece and exits
                                            ' before the window and the counter.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE SUPERIEUR

            If Module2.trg2 = 1 Then

                ' Partner below, checked as in the left branch: same Left, Top 53 greater, h key,
                ' codes 2 or 4. It reuses chiffre4h and sets trh2.
                For Module2.f = 1 To 61 Step 1
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                        For Each Module2.ctrl3 In Me.Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then

                                If Module2.ctrl3.Enabled = False Then

                                    'on veut connaitre la couleur (coloriage triangle)

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle25_5.Top + 53 = Module2.ctrl3.Top And triangle25_5.Left = Module2.ctrl3.Left Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                            'on veut connaitre la couleur (chiffrage triangle)

                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            Module2.chiffre4h = Module2.chiffreh
                                            Module2.trh2 = 1

                                        Else
                                            ' This is the same undo as above: the piece returns to
                                            ' the start spot, is enabled, and the handler exits.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            End If

            'PERMUTATION

            For Module2.h = 1 To 61 Step 1

                ' The overlap check runs again, now against the position set by a right-side snap
                ' or, with no snap, the drop position.
                For Module2.i = 1 To 5 Step 2

                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                    For Each Module2.ctrl4 In Me.Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then

                            If Module2.ctrl4.Enabled = False Then

                                If triangle25_5.Top = Module2.ctrl4.Top And triangle25_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle25_5" Then

                                    triangle25_5.Enabled = True 'triangle reste vert (mouvement pemis par angle neutre)
                                    triangle25_5.Top = triangle25_2.Top 'triangle25_5=vert, triangle25_2=situation départ
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            'CALCUL

            If Module2.trg2 = 1 Then 'il faut que le triangle vert soit au-dessous d'un triangle blanc

                ' Window for the right branch. Row one pairs chiffre2g with chiffre1d, row two
                ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
                Dim operation As New calculseul

                operation.Show()

                If Module2.operation = 1 Then

                    operation.chiffre1.Text = Module2.chiffre2g
                    operation.chiffre2.Text = Module2.chiffre1d
                    operation.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then

                    ' chiffre1d is 9, so chiffre2g = 5 gives 9 - 5 and chiffre2g = 11 gives 11 -
                    ' 9.
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        operation.chiffre1.Text = Module2.chiffre2g
                        operation.chiffre2.Text = Module2.chiffre1d
                    Else
                        operation.chiffre1.Text = Module2.chiffre1d
                        operation.chiffre2.Text = Module2.chiffre2g
                    End If

                    operation.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then
                        operation.chiffre1.Text = Module2.chiffre2g
                        operation.chiffre2.Text = Module2.chiffre1d
                    Else
                        operation.chiffre1.Text = Module2.chiffre1d
                        operation.chiffre2.Text = Module2.chiffre2g
                    End If

                    operation.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If Module2.chiffre2g > Module2.chiffre1d Then
                        operation.chiffre1.Text = Module2.chiffre2g
                        operation.chiffre2.Text = Module2.chiffre1d
                    Else
                        operation.chiffre1.Text = Module2.chiffre1d
                        operation.chiffre2.Text = Module2.chiffre2g
                    End If

                    operation.signe1.Text = ":"

                End If

                ' Row two depends on trd2, the flag for the partner on the left.
                If Module2.trd2 = 1 Then

                    If Module2.operation = 1 Then
                        operation.chiffre3.Text = Module2.chiffre3d
                        operation.chiffre4.Text = Module2.chiffre1g
                        operation.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If Module2.chiffre3d > Module2.chiffre1g Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d

                        End If
                        operation.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d
                        End If

                        operation.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then

                        If Module2.chiffre3d > Module2.chiffre1g Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d

                        End If
                        operation.signe2.Text = ":"

                    End If

                End If

                ' Row three depends on trh2, the flag for the partner below.
                If Module2.trh2 = 1 Then

                    If Module2.operation = 1 Then
                        operation.chiffre5.Text = Module2.chiffre4h
                        operation.chiffre6.Text = Module2.chiffre1b
                        operation.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If Module2.chiffre4h > Module2.chiffre1b Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h

                        End If
                        operation.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h
                        End If

                        operation.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then

                        If Module2.chiffre4h > Module2.chiffre1b Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h

                        End If
                        operation.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked with slashes as in the left branch, keyed on trd2 and
                ' trh2.
                If Module2.trd2 = 0 Then
                    operation.chiffre3.Text = "/"
                    operation.chiffre4.Text = "/"
                    operation.resultat2.Text = "/"
                    operation.resultat2.Enabled = False
                End If

                If Module2.trh2 = 0 Then
                    operation.chiffre5.Text = "/"
                    operation.chiffre6.Text = "/"
                    operation.resultat3.Text = "/"
                    operation.resultat3.Enabled = False
                End If

                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    operation.total.Text = "/"
                    operation.total.Enabled = False
                End If

                ' The m labels follow the same rule as before, keyed on this branch's flags.
                If Module2.chiffremultiple = 1 Then

                    operation.m1.Text = Module2.nombrechiffre & " x"
                    operation.m2.Text = Module2.nombrechiffre & " x"

                    If Module2.trd2 = 1 Then
                        operation.m3.Text = Module2.nombrechiffre & " x"
                        operation.m4.Text = Module2.nombrechiffre & " x"
                    End If

                    If Module2.trh2 = 1 Then
                        operation.m5.Text = Module2.nombrechiffre & " x"
                        operation.m6.Text = Module2.nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        'CHIFFRE HAUT

        If Module2.trg1 = 0 And Module2.trg2 = 0 Then

            ' Top branch, tried only after both side scans found nothing. The piece is expected 53
            ' pixels above the partner and at the same Left, within ten pixels each way, with an h
            ' key and codes 2 or 4.
            For Module2.a = 1 To 61 Step 1
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b

                    For Each Module2.ctrl In Me.Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then

                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'on veut connaitre la couleur (coloriage triangle)

                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Example: with the partner at Top 300, Left 100, a drop at Top
                                ' 250, Left 95 gives 250 - 300 + 53 = 3 and a Left difference of
                                ' -5. Both are in range, so the piece snaps to Top 247, Left 100.
                                If triangle25_5.Top - Module2.ctrl.Top + 53 <= 10 And triangle25_5.Top - Module2.ctrl.Top + 53 >= -10 And triangle25_5.Left - Module2.ctrl.Left <= 10 And triangle25_5.Left - Module2.ctrl.Left >= -10 Then

                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then

                                        'on veut connaitre la couleur (chiffrage triangle)

                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                        Call chiffrage()

                                        ' chiffre2h becomes row one's first operand, paired with
                                        ' chiffre1b.
                                        Module2.chiffre2h = Module2.chiffreh
                                        triangle25_5.Top = Module2.ctrl.Top - 53
                                        triangle25_5.Left = Module2.ctrl.Left
                                        triangle25_5.Enabled = False
                                        ' trg3 = 1 allows the further scans, the window and the
                                        ' counter for this branch.
                                        Module2.trg3 = 1
                                    Else
                                        ' On a wrong colour the piece returns to the start spot
                                        ' and the handler ends, with no window and no count.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next
            Next

            'TRIANGLES INFERIEURS - CHIFFRE HAUT

            If Module2.trg3 = 1 Then 'si trg3=1 on continue sinon triangle reste vert

                ' Next partner: a placed piece exactly 30 pixels to the left at the same Top, read
                ' with a d key and codes 3 or 4 into chiffre3d.
                For Module2.c = 1 To 61 Step 1
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d

                        For Each Module2.ctrl2 In Me.Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then

                                If Module2.ctrl2.Enabled = False Then

                                    'on veut connaitre la couleur (coloriage triangle)

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle25_5.Left - 30 = Module2.ctrl2.Left And triangle25_5.Top = Module2.ctrl2.Top Then

                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then

                                            'on veut connaitre la couleur (chiffrage triangle)

                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1

                                        Else
                                            ' This undoes the snap, re-enables the piece and
                                            ' exits.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE VOISIN

            If Module2.trg3 = 1 Then

                ' Then a partner exactly 30 pixels to the right, with a g key and codes 1 or 4,
                ' stored in chiffre3g. Both side scans raise the same flag trd3, which is the flag
                ' row two of the window tests.
                For Module2.f = 1 To 61 Step 1
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g

                        For Each Module2.ctrl3 In Me.Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then

                                If Module2.ctrl3.Enabled = False Then

                                    'on veut connaitre la couleur (coloriage triangle)

                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' With the piece at Left 100, Top 247, only a piece at Left
                                    ' 130, Top 247 qualifies.
                                    If triangle25_5.Left + 30 = Module2.ctrl3.Left And triangle25_5.Top = Module2.ctrl3.Top Then

                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then

                                            'on veut connaitre la couleur (chiffrage triangle)

                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                            Call chiffrage()

                                            Module2.chiffre3g = Module2.chiffreg
                                            Module2.trd3 = 1

                                        Else
                                            ' The same undo applies: the piece goes back to the
                                            ' start spot, is enabled, and the handler exits.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next

            End If

            'PERMUTATION

            For Module2.h = 1 To 61 Step 1

                ' The overlap check runs a third time, against the position set by a top snap.
                For Module2.i = 1 To 5 Step 2

                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i

                    For Each Module2.ctrl4 In Me.Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then

                            If Module2.ctrl4.Enabled = False Then

                                If triangle25_5.Top = Module2.ctrl4.Top And triangle25_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle25_5" Then

                                    triangle25_5.Enabled = True 'triangle reste vert (mouvement pemis par angle neutre)
                                    triangle25_5.Top = triangle25_2.Top 'triangle25_5=vert, triangle25_2=situation départ
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            'CALCUL

            If Module2.trg3 = 1 Then 'il faut que le triangle vert soit au-dessous d'un triangle blanc

                ' Window for the top branch. Row one pairs chiffre2h with chiffre1b, row two pairs
                ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b; each
                ' extra row is filled only when its flag is set.
                Dim operation As New calculseul

                operation.Show()

                If Module2.operation = 1 Then

                    operation.chiffre1.Text = Module2.chiffre2h
                    operation.chiffre2.Text = Module2.chiffre1b
                    operation.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then

                    ' chiffre1b is 9, so chiffre2h = 12 gives 12 - 9 and chiffre2h = 6 gives 9 -
                    ' 6.
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        operation.chiffre1.Text = Module2.chiffre2h
                        operation.chiffre2.Text = Module2.chiffre1b
                    Else
                        operation.chiffre1.Text = Module2.chiffre1b
                        operation.chiffre2.Text = Module2.chiffre2h
                    End If

                    operation.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)

                    If Module2.mul = 1 Then
                        operation.chiffre1.Text = Module2.chiffre2h
                        operation.chiffre2.Text = Module2.chiffre1b
                    Else
                        operation.chiffre1.Text = Module2.chiffre1b
                        operation.chiffre2.Text = Module2.chiffre2h
                    End If

                    operation.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then

                    If Module2.chiffre2h > Module2.chiffre1b Then
                        operation.chiffre1.Text = Module2.chiffre2h
                        operation.chiffre2.Text = Module2.chiffre1b
                    Else
                        operation.chiffre1.Text = Module2.chiffre1b
                        operation.chiffre2.Text = Module2.chiffre2h
                    End If

                    operation.signe1.Text = ":"

                End If

                ' Row two depends on trd3, raised by either side scan of this branch.
                If Module2.trd3 = 1 Then

                    If Module2.operation = 1 Then
                        operation.chiffre3.Text = Module2.chiffre3d
                        operation.chiffre4.Text = Module2.chiffre1g
                        operation.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If Module2.chiffre3d > Module2.chiffre1g Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d

                        End If
                        operation.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d
                        End If

                        operation.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then

                        If Module2.chiffre3d > Module2.chiffre1g Then
                            operation.chiffre3.Text = Module2.chiffre3d
                            operation.chiffre4.Text = Module2.chiffre1g
                        Else
                            operation.chiffre3.Text = Module2.chiffre1g
                            operation.chiffre4.Text = Module2.chiffre3d

                        End If
                        operation.signe2.Text = ":"

                    End If

                End If

                ' Row three depends on trh3.
                If Module2.trh3 = 1 Then

                    If Module2.operation = 1 Then
                        operation.chiffre5.Text = Module2.chiffre4h
                        operation.chiffre6.Text = Module2.chiffre1b
                        operation.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then

                        If Module2.chiffre4h > Module2.chiffre1b Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h

                        End If
                        operation.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)

                        If Module2.mul = 1 Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h
                        End If

                        operation.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then

                        If Module2.chiffre4h > Module2.chiffre1b Then
                            operation.chiffre5.Text = Module2.chiffre4h
                            operation.chiffre6.Text = Module2.chiffre1b
                        Else
                            operation.chiffre5.Text = Module2.chiffre1b
                            operation.chiffre6.Text = Module2.chiffre4h

                        End If
                        operation.signe3.Text = ":"

                    End If

                End If

                ' Rows whose flag is 0 are shown as slashes with their answer boxes disabled.
                If Module2.trd3 = 0 Then
                    operation.chiffre3.Text = "/"
                    operation.chiffre4.Text = "/"
                    operation.resultat2.Text = "/"
                    operation.resultat2.Enabled = False
                End If

                If Module2.trh3 = 0 Then
                    operation.chiffre5.Text = "/"
                    operation.chiffre6.Text = "/"
                    operation.resultat3.Text = "/"
                    operation.resultat3.Enabled = False
                End If

                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    operation.total.Text = "/"
                    operation.total.Enabled = False
                End If

                ' The m labels follow the same rule, keyed on trd3 and trh3.
                If Module2.chiffremultiple = 1 Then

                    operation.m1.Text = Module2.nombrechiffre & " x"
                    operation.m2.Text = Module2.nombrechiffre & " x"

                    If Module2.trd3 = 1 Then
                        operation.m3.Text = Module2.nombrechiffre & " x"
                        operation.m4.Text = Module2.nombrechiffre & " x"
                    End If

                    If Module2.trh3 = 1 Then
                        operation.m5.Text = Module2.nombrechiffre & " x"
                        operation.m6.Text = Module2.nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        'COMPTEUR

        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            ' Reached only when no reject or overlap exited early, so the counter rises by one for
            ' each accepted drop, however many extra partners were found. The new value is also
            ' written to the compteur control.
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle
        End If

        'TRIANGLE UNIQUE
        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then

            ' If no side found a partner in range, the piece goes back to the start spot without
            ' an early exit. This handler did not disable it on that path.
            triangle25_5.Top = triangle25_2.Top
            triangle25_5.Left = triangle25_2.Left

        End If

    End Sub

End Class
