' Handles the mouse release on the draggable piece triangle20_3 inside Panel1: a right release
' swaps it for triangle20_4, and any other release tries to fix it against pieces already fixed on
' the board. Fixed pieces are the disabled controls named triangle<n>_<k>. Three placements are
' tried in turn: as the right-hand neighbour of such a piece, as its left-hand neighbour, then
' directly above it. For each, couleur_triangle checks the anchor's edge code through the shared
' fields couleur1 and couleur, and chiffrage reads its value through chiffre, chiffred, chiffreg
' and chiffreh. Once anchored, the other neighbours are checked at exact offsets, and the drop is
' undone if another disabled odd-suffix piece already occupies the spot. An accepted placement
' opens a calculseul form with one exercise row per matched edge, driven by the global operation,
' chiffremultiple and nombrechiffre, and increments compteurtriangle; a rejected or unmatched drop
' sends the piece back to triangle20_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Works only from triangle20_3's Top and Left at the moment of release, comparing them with
    ''' the positions of other controls in Panel1.
    ''' </summary>
    Private Sub triangle20_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_3.MouseUpEvent
        ' Button codes follow the VB6 convention: 2 is the right button and 1 the left. A right
        ' release swaps to triangle20_4 and returns, so the placement checks below do not run for
        ' triangle20_3.
        If e.button = 2 Then
            triangle20_3.Visible = False
            triangle20_4.Visible = True
            ' BringToFront puts the swapped-in control on top of the panel's z-order, so it is not
            ' hidden behind overlapping pieces.
            triangle20_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button except the right one leaves
        ' _mouseDown as it was, yet still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Three form variables are declared, but the branches below exclude each other: the second
        ' runs only when trg1 is 0, and the third only when trg1 and trg2 are both 0. At most one
        ' form is therefore created per release.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' All nine match flags are cleared on every release, so results from an earlier drop
        ' cannot leak in. trgN marks the anchor found by branch N; trdN and trhN mark the extra
        ' side and vertical neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three edge values. Each exercise row pairs one of them with the
        ' touching neighbour's value: chiffre1g with a piece on the left, chiffre1d with a piece
        ' on the right, and chiffre1b with the piece below.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 7

        ' Branch 1 walks every even-suffix name from triangle1_2 to triangle61_6, which is 183
        ' names. For each name, the inner loop scans all of Panel1's controls to find the one with
        ' that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls can be anchors, because a successful snap
                        ' disables the piece. The Top test also drops any piece not lying above
                        ' socle1.Top minus triangle1_1.Height. Example: with socle1.Top 400 and a
                        ' height of 50, only anchors with Top below 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 characters of "triangle", and the
                            ' length 12 simply takes the rest, so triangle20_2 gives couleur1 =
                            ' coul20_2d. couleur_triangle runs straight after, and couleur is read
                            ' as the code for that edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            'gauche
                            couleur_triangle()
                            ' Snap window: the drop counts when triangle20_3 is within 10 pixels
                            ' of the anchor's Top and within 10 pixels of the anchor's Left plus
                            ' 30. Example: an anchor at Left 100, Top 200 and a release at Left
                            ' 137, Top 195 give differences of 7 and -5, so the piece snaps to
                            ' Left 130, Top 200. A release at Left 141 gives 11 and is ignored for
                            ' this anchor.
                            If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And triangle20_3.Left - (ctrl.Left + 30) <= 10 And triangle20_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Edge codes: the d edge accepts 1 or 4, the g edge 2 or 4, and
                                ' the h edge 3 or 4, so 4 matches on any side. Any other code on
                                ' an anchor inside the window cancels the whole drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must be set before chiffrage is called, and chiffred
                                    ' is copied only afterwards. The anchor's value is kept in
                                    ' chiffre2d for the first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The loops do not stop after a match, and later anchors are
                                    ' compared with these snapped coordinates. A second anchor
                                    ' within 10 pixels of the new spot is therefore checked too,
                                    ' and can still cancel the drop.
                                    triangle20_3.Top = ctrl.Top
                                    triangle20_3.Left = ctrl.Left + 30
                                    triangle20_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece to where triangle20_2 sits and
                                    ' leaves the handler, so no form opens and the counter is not
                                    ' incremented.
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, this looks for a fixed piece exactly 30 pixels to its right at
        ' the same Top. Exact equality is used here, with no 10-pixel window, and the neighbour's
        ' g edge is tested.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle20_3.Left + 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is copied only after chiffrage has run. It
                                        ' becomes chiffre3g for the second exercise row, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also sets Enabled back to True, undoing
                                        ' the Enabled = False from the snap, before the piece
                                        ' returns to triangle20_2's spot.
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check of branch 1: a fixed piece exactly 53 pixels below at the same Left, tested
        ' on its h edge. Its value becomes chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 200 needs the lower neighbour at
                                ' exactly Top 253 and the same Left; Top 254 is not matched.
                                If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whatever the first scan found. The odd-suffix names triangle1_1 to
        ' triangle61_5 share this piece's suffix parity. A disabled one at exactly the same Top
        ' and Left means the spot is taken, so the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle20_3 from matching itself, since the
                            ' snap has already disabled it and it carries an odd suffix.
                            If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                triangle20_3.Enabled = True
                                triangle20_3.Top = triangle20_2.Top
                                triangle20_3.Left = triangle20_2.Left
                                triangle20_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only an anchored drop builds an exercise. Show opens calculseul modelessly, so this
        ' handler keeps filling its labels after the form appears.
        If trg1 = 1 Then

            ' A fresh calculseul instance is created each time, so every accepted drop opens its
            ' own window.
            calc = New calculseul
            calc.Show()

            ' operation selects the exercise: 1 writes "+", 2 writes "-", 3 writes "x" and 4
            ' writes ":" to signe1. Any other value leaves the operand and sign labels of this row
            ' unset.
            If operation = 1 Then
                ' For addition, the anchor's value always comes first. Example: chiffre2d 3 with
                ' chiffre1g 7 shows 3 + 7.
                calc.chiffre1.Text = CStr(chiffre2d)
                calc.chiffre2.Text = CStr(chiffre1g)
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value is placed first so the shown difference is not
                ' negative. On a tie, the else branch puts chiffre1g first, which shows the same
                ' numbers. Example: chiffre2d 3 gives 7 - 3.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3) and Int yields 1 or 2 with equal odds. Example: Rnd 0.73 gives 2.46,
                ' so mul is 2 and the piece's own value is shown first.
                Randomize()
                mul = Int((2) * (Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with the same tie
                ' behaviour.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = ":"
            End If

            ' The second row applies the same operation rules to the right-hand neighbour's
            ' chiffre3g and this piece's chiffre1d. It is filled only if that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = CStr(chiffre3g)
                    calc.chiffre4.Text = CStr(chiffre1d)
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * (Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = CStr(chiffre4h)
                    calc.chiffre6.Text = CStr(chiffre1b)
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * (Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            'camouflage choix réponse
            'partie droite
            If trd1 = 0 Then
                ' A row without a matched neighbour is masked with "/" and its answer box is
                ' disabled, so only rows that stand for real contacts can be answered.
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            'partie haut
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            'total
            If trd1 = 0 And trh1 = 0 Then
                ' The total box is disabled only when both extra rows are masked. With at least
                ' one extra row, the total stays active.
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's m labels get nombrechiffre followed by
            ' " x" (nombrechiffre 3 gives "3 x"). The m labels of masked rows are left untouched.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'deplacement a gauche
        If trg1 = 0 Then
            'gauche triangle
            For a = 1 To 61
                ' Branch 2, tried only when branch 1 found no anchor: the piece goes to the left
                ' of an anchor, at the anchor's Left minus 30, and the anchor's g edge is tested.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                'gauche
                                couleur_triangle()
                                ' This uses the same 10-pixel window, now centred on the anchor's
                                ' Left minus 30. Example: an anchor at Left 100 and a release at
                                ' Left 64 give 64 - 70 = -6, which is inside the window, so the
                                ' piece snaps to Left 70.
                                If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And triangle20_3.Left - (ctrl.Left - 30) <= 10 And triangle20_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_3.Top = ctrl.Top
                                        triangle20_3.Left = ctrl.Left - 30
                                        triangle20_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path of the handler.
                                        gauche = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece at anchor.Left - 30, its left neighbour must sit exactly 30 further
            ' left, at anchor.Left - 60, and is tested on its d edge. Example: anchor 100, piece
            ' 70, neighbour 40. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same as in branch 1, and also writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this branch the overlap check runs even when trg2 is 0, comparing the unsnapped
            ' release position. An exact overlap there also sends the piece back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the branch-2 exercise. Row 1 pairs the anchor's chiffre2g with chiffre1d, row
            ' 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4h
            ' with chiffre1b, all under the operation rules used for calc.
            If trg2 = 1 Then

                calc2 = New calculseul
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = CStr(chiffre2g)
                    calc2.chiffre2.Text = CStr(chiffre1d)
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = CStr(chiffre2g)
                        calc2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc2.chiffre1.Text = CStr(chiffre1d)
                        calc2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same coin flip as before decides which operand comes first: mul 1 puts
                    ' the anchor's chiffre2g first, and mul 2 puts chiffre1d first.
                    mul = Int((2) * (Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = CStr(chiffre2g)
                        calc2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc2.chiffre1.Text = CStr(chiffre1d)
                        calc2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = CStr(chiffre2g)
                        calc2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc2.chiffre1.Text = CStr(chiffre1d)
                        calc2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = CStr(chiffre3d)
                        calc2.chiffre4.Text = CStr(chiffre1g)
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = CStr(chiffre3d)
                            calc2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc2.chiffre3.Text = CStr(chiffre1g)
                            calc2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * (Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = CStr(chiffre3d)
                            calc2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc2.chiffre3.Text = CStr(chiffre1g)
                            calc2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = CStr(chiffre3d)
                            calc2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc2.chiffre3.Text = CStr(chiffre1g)
                            calc2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = CStr(chiffre4h)
                        calc2.chiffre6.Text = CStr(chiffre1b)
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = CStr(chiffre4h)
                            calc2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc2.chiffre5.Text = CStr(chiffre1b)
                            calc2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * (Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = CStr(chiffre4h)
                            calc2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc2.chiffre5.Text = CStr(chiffre1b)
                            calc2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = CStr(chiffre4h)
                            calc2.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc2.chiffre5.Text = CStr(chiffre1b)
                            calc2.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If

                'camouflage choix réponse
                'partie droite
                If trd2 = 0 Then
                    ' Masking mirrors branch 1, driven by trd2 and trh2; the total is disabled
                    ' only when both are 0.
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                'partie haut
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                'total
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Branch 3, tried only when neither side placement matched: the piece is placed above an
        ' anchor, with its Top at the anchor's Top minus 53 and the same Left, and the anchor's h
        ' edge is tested.
        If trg1 = 0 And trg2 = 0 Then
            'en bas
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical window is centred on anchor.Top - 53: Top -
                                ' ctrl.Top + 53 must lie within ±10. Example: an anchor at Top 300
                                ' and a release at Top 250 give 250 - 300 + 53 = 3, so the piece
                                ' snaps to Top 247.
                                If triangle20_3.Top - ctrl.Top + 53 <= 10 And triangle20_3.Top - ctrl.Top + 53 >= -10 And triangle20_3.Left - ctrl.Left <= 10 And triangle20_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle20_3.Top = ctrl.Top - 53
                                        triangle20_3.Left = ctrl.Left
                                        ' Disabling the piece lets it satisfy the Enabled = False
                                        ' tests used by the neighbour and overlap scans that
                                        ' follow.
                                        triangle20_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the raised piece: one exactly 30 to the left is read on its d
            ' edge into chiffre3d, and either side match sets trd3. Example: a piece at Left 100
            ' looks for a left neighbour at Left 70.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand check looks exactly 30 to the right at the same Top, so a piece at
            ' Left 100 expects that neighbour at Left 130, tested on its g edge. It also sets
            ' trd3, so a single flag covers both sides.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_3.Left + 30 = ctrl3.Left And triangle20_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_3.Top = triangle20_2.Top
                                            triangle20_3.Left = triangle20_2.Left
                                            triangle20_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rule applies after the raised placement, comparing exact positions
            ' against disabled odd-suffix pieces other than triangle20_3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's chiffre2h with chiffre1b. Row 2 is gated on trd3 and reads
            ' chiffre3d against chiffre1g. Row 3 is gated on trh3.
            If trg3 = 1 Then

                calc3 = New calculseul
                calc3.Show()

                If operation = 1 Then
                    calc3.chiffre1.Text = CStr(chiffre2h)
                    calc3.chiffre2.Text = CStr(chiffre1b)
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = CStr(chiffre2h)
                        calc3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc3.chiffre1.Text = CStr(chiffre1b)
                        calc3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * (Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = CStr(chiffre2h)
                        calc3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc3.chiffre1.Text = CStr(chiffre1b)
                        calc3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = CStr(chiffre2h)
                        calc3.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc3.chiffre1.Text = CStr(chiffre1b)
                        calc3.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = CStr(chiffre3d)
                        calc3.chiffre4.Text = CStr(chiffre1g)
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = CStr(chiffre3d)
                            calc3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc3.chiffre3.Text = CStr(chiffre1g)
                            calc3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * (Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = CStr(chiffre3d)
                            calc3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc3.chiffre3.Text = CStr(chiffre1g)
                            calc3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = CStr(chiffre3d)
                            calc3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc3.chiffre3.Text = CStr(chiffre1g)
                            calc3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = CStr(chiffre4h)
                        calc3.chiffre6.Text = CStr(chiffre1b)
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = CStr(chiffre4h)
                            calc3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc3.chiffre5.Text = CStr(chiffre1b)
                            calc3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * (Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = CStr(chiffre4h)
                            calc3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc3.chiffre5.Text = CStr(chiffre1b)
                            calc3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = CStr(chiffre4h)
                            calc3.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc3.chiffre5.Text = CStr(chiffre1b)
                            calc3.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If

                'camouflage choix réponse
                'partie droite
                If trd3 = 0 Then
                    ' Masking follows the same rules as the other two forms, driven by trd3 and
                    ' trh3.
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If 'partie haut
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If 'total
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the m labels are filled for row 1 and for any row
                ' whose flag is set, as in the other branches.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'le remontage effacement
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Any accepted anchor counts as one placement, even when some exercise rows are
            ' masked. compteur shows the running count, with the number assigned directly to Text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' A release that fixed the piece nowhere, and was not already sent back by an early
            ' exit, returns it to triangle20_2's position.
            triangle20_3.Top = triangle20_2.Top
            triangle20_3.Left = triangle20_2.Left
        End If

    End Sub

End Class
