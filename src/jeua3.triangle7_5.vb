' Handles the release of the draggable piece triangle7_5 over the Panel1 board. A right click
' swaps it for triangle7_6. Any other release tries to lock it beside an already placed piece,
' which is found by Enabled = False and a name of the form "triangle<n>_<m>". Three anchor cases
' run in order: right of a piece, left of it, then above it. Each case looks for more touching
' neighbours, rejects a stacked spot, and opens a calculseul window with one number pair per
' touching side. A success bumps compteur, and a failed check returns the piece to triangle7_2's
' position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' State lives in form-level fields. The trg/trd/trh flags of all three cases are cleared on
    ''' every release, and chiffre1g, chiffre1d and chiffre1b are reloaded with this piece's fixed
    ''' side values. Case 2 runs only when case 1 found no anchor, and case 3 only when neither did,
    ''' so at most one calculseul window opens per release. Any Exit Sub before the end also skips
    ''' the counter update.
    ''' </summary>
    Private Sub triangle7_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_5.MouseUpEvent
        ' Button 2 is the right button. It swaps in triangle7_6 in front of this piece, and the drop
        ' checks below do not run for triangle7_5.
        If e.button = 2 Then
            ' The right click only swaps visibility. Neither piece is moved, so triangle7_6 shows
            ' wherever it already sits, and no flag, counter or position check runs.
            triangle7_5.Visible = False
            triangle7_6.Visible = True
            triangle7_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release of any button other than 1 or 2 still
        ' runs the placement checks below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Per case, trg records the anchor match, trd the side neighbour and trh the lower
        ' neighbour. They are fields, so they must be zeroed here or the previous drop's results
        ' would leak into the window filling and the counter logic.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values, each paired with the value read from a
        ' neighbour's touching side. chiffre1g pairs with the anchor in case 1 and the left
        ' neighbour in cases 2 and 3. chiffre1d pairs with the right neighbour in case 1 and the
        ' anchor in case 2. chiffre1b pairs with the piece below, or the anchor in case 3.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 3

        '1er test
        '   'si la case est active et qu'elle est derriere le socle et qu'elle est a une hauter de 50 au dessus du triangle 1_2
        For a = 1 To 61
            ' Anchor candidates are only the even-suffix names triangle1_2 to triangle61_6, 183
            ' names in all. Each name costs a full scan of Panel1.Controls, so the test costs
            ' about 183 times the control count.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Matching is by Name string, so a name with no control behind it finds nothing
                ' and is skipped. The inner loop does not stop at the first hit.
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A candidate must already be placed (disabled) and stand at least one
                        ' triangle1_1 height above socle1's top. For example, with socle1.top 500
                        ' and a height of 50, only tops smaller than 450 qualify, so lower pieces
                        ' are never anchors.
                        If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". The final letter picks
                            ' which side of that piece is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' before it. The test below accepts a drop within 10 pixels each way
                            ' of the spot 30 pixels right of the candidate. With the candidate at
                            ' left 100, top 200, a drop at left 137, top 195 gives 7 and -5 and
                            ' matches; left 141 gives 11 and fails.
                            couleur_triangle()
                            '        'si la case est active et le triangle noir colle a la case active (position x et position y, avec marge de errerur de 10)
                            If triangle7_5.top - ctrl.top <= 10 And triangle7_5.top - ctrl.top >= -10 And triangle7_5.left - (ctrl.left + 30) <= 10 And triangle7_5.left - (ctrl.left + 30) >= -10 Then
                                'si la couleur permet le chiffrage de la case a droite
                                If couleur = 3 Or couleur = 4 Then
                                    ' Colour 3 or 4 lets this side be read. chiffre takes the same
                                    ' key as couleur1, chiffrage fills chiffred, and the value is
                                    ' kept in chiffre2d for row 1 of the window against chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'colle le triangle noir a la case active
                                    triangle7_5.top = ctrl.top
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and stacking tests below compare positions with = and no
                                    ' tolerance. They rely on triangle7_5 now being exactly at
                                    ' ctrl.left + 30 and ctrl.top.
                                    triangle7_5.left = ctrl.left + 30
                                    'rend la case inactive
                                    triangle7_5.Enabled = False
                                    ' With Enabled set to False just above, this piece now counts
                                    ' as placed for later scans and can itself serve as an anchor.
                                    ' trg1 = 1 selects case 1 and keeps cases 2 and 3 from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' A touching spot whose side colour does not allow reading
                                    ' rejects the whole drop. The piece goes back to triangle7_2's
                                    ' position, and the handler ends with no window and no count.
                                    triangle7_5.top = triangle7_2.top
                                    triangle7_5.left = triangle7_2.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'si un triangle a ete ajouter a gauche
        If trg1 = 1 Then
            '2eme test
            'processus gauche
            For c = 1 To 61
                ' The case 1 right-hand neighbour is searched among placed even-suffix pieces, but
                ' without the height limit against socle1 used for anchors.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                ' The key ends in "g", so that side of the candidate is looked up.
                                ' The test below needs exact equality: triangle7_5 at left 130,
                                ' top 200 matches only a piece at left 160, top 200.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                If triangle7_5.left + 30 = ctrl2.left And triangle7_5.top = ctrl2.top Then
                                    'si la couleur permet le chiffrage de la case a droite
                                    If couleur = 1 Or couleur = 4 Then
                                        ' Colour 1 or 4 allows reading. chiffrage fills chiffreg,
                                        ' the value goes to chiffre3g for row 2 against chiffre1d,
                                        ' and trd1 = 1 turns row 2 on.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This failure comes after the anchor match disabled
                                        ' triangle7_5, so it is enabled again before going back.
                                        ' Without that it would stay marked as placed at its start
                                        ' spot.
                                        triangle7_5.top = triangle7_2.top
                                        triangle7_5.left = triangle7_2.left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'si un triangle a ete ajouter a droite
        If trg1 = 1 Then
            '3eme test
            'processus haut
            For f = 1 To 61
                ' The case 1 lower neighbour must sit exactly 53 pixels lower at the same left.
                ' For example, triangle7_5 at top 200, left 130 matches only a piece at top 253,
                ' left 130.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                ' The key ends in "h". Colour 2 or 4 accepts that side, chiffrage
                                ' fills chiffreh, the value lands in chiffre4h, and trh1 = 1 turns
                                ' row 3 on.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                If triangle7_5.top + 53 = ctrl3.top And triangle7_5.left = ctrl3.left Then
                                    'si la couleur permet le chiffrage de la case a droite
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as the right-neighbour test:
                                        ' re-enable, return to triangle7_2's position, and end
                                        ' without a window or count.
                                        triangle7_5.top = triangle7_2.top
                                        triangle7_5.left = triangle7_2.left
                                        triangle7_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'si se'est trois autres sont au meme endroit on les supprime
        For h = 1 To 61
            ' The stacking check runs whatever was matched and covers odd-suffix names only.
            ' triangle7_5 belongs to that set, which is why its own name is excluded below. Any
            ' other placed odd-suffix piece at exactly the same top and left rejects the drop.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle7_5.top = ctrl4.top And triangle7_5.left = ctrl4.left And ctrl4.name <> "triangle7_5" Then
                                ' Rollback re-enables the piece and moves it back to triangle7_2's
                                ' position. It exits before any window or counter update.
                                triangle7_5.Enabled = True
                                triangle7_5.top = triangle7_2.top
                                triangle7_5.left = triangle7_2.left
                                triangle7_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' On a case 1 success, a fresh calculseul window is created and shown, and its fields are
        ' filled after Show. Row 1 is always filled; rows 2 and 3 only when trd1 and trh1 say
        ' those neighbours were read.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.show()

            ' operation selects one sign shared by all rows: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves the operand and sign fields
            ' untouched.
            If operation = 1 Then
                calcul.chiffre1.text = chiffre2d
                calcul.chiffre2.text = chiffre1g
                calcul.signe1.text = "+"
            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first, so the expected result is not negative.
                ' chiffre2d 7 against chiffre1g 5 shows 7 - 5, while chiffre2d 3 shows 5 - 3. On a
                ' tie chiffre1g is written first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = "-"
            ElseIf operation = 3 Then
                ' Order does not change a product, so it is picked at random. Rnd() lies in [0,1),
                ' so Int(2 * Rnd() + 1) is 1 or 2 with equal odds, and Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 2 and 5 show as 5 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.text = chiffre2d
                    calcul.chiffre2.text = chiffre1g
                Else
                    calcul.chiffre1.text = chiffre1g
                    calcul.chiffre2.text = chiffre2d
                End If
                calcul.signe1.text = ":"
            End If

            ' Row 2 applies the same operand rules to chiffre3g against chiffre1d, and only when
            ' the right-hand neighbour was read.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.text = chiffre3g
                    calcul.chiffre4.text = chiffre1d
                    calcul.signe2.text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.text = chiffre3g
                        calcul.chiffre4.text = chiffre1d
                    Else
                        calcul.chiffre3.text = chiffre1d
                        calcul.chiffre4.text = chiffre3g
                    End If
                    calcul.signe2.text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4h with chiffre1b under the same rules when a lower neighbour was
            ' read.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.text = chiffre4h
                    calcul.chiffre6.text = chiffre1b
                    calcul.signe3.text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                    Else
                        calcul.chiffre5.text = chiffre1b
                        calcul.chiffre6.text = chiffre4h
                    End If
                    calcul.signe3.text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its result box. The
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.text = "/"
                calcul.chiffre4.text = "/"
                calcul.resultat2.text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.text = "/"
                calcul.chiffre6.text = "/"
                calcul.resultat3.text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With only row 1 present there is nothing to add up, so total is also set to "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a label made of nombrechiffre
            ' followed by " x". With nombrechiffre 3 the labels read "3 x". Rows 2 and 3 get
            ' labels only when present.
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

        ' Case 2 runs only when case 1 found no anchor. Here the piece is tested as lying to the
        ' left of a placed piece.
        If trg1 = 0 Then


            '4eme test


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            ' This is the same anchor filter as case 1: placed even-suffix pieces
                            ' at least one triangle1_1 height above socle1.
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then


                                ' The "g" side of the candidate is read here. The test below
                                ' matches a drop within 10 pixels of the spot 30 pixels left of
                                ' the candidate. A candidate at left 100, top 200 takes drops with
                                ' left 60 to 80 and top 190 to 210.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                If triangle7_5.top - ctrl.top <= 10 And triangle7_5.top - ctrl.top >= -10 And triangle7_5.left - (ctrl.left - 30) <= 10 And triangle7_5.left - (ctrl.left - 30) >= -10 Then
                                    'si la couleur permet le chiffrage de la case a droite
                                    If couleur = 1 Or couleur = 4 Then
                                        ' Colour 1 or 4 accepts the anchor. Its value goes to
                                        ' chiffre2g for row 1 against chiffre1d, and the piece
                                        ' then snaps to exactly 30 pixels left of the candidate
                                        ' and is disabled.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'colle le triangle noir a la case active
                                        triangle7_5.top = ctrl.top
                                        triangle7_5.left = ctrl.left - 30
                                        'rend la case inactive
                                        triangle7_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' An anchor side that may not be read rejects the drop at
                                        ' once and returns the piece to triangle7_2's position.
                                        triangle7_5.top = triangle7_2.top
                                        triangle7_5.left = triangle7_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            '5eme test
            'processus droit
            If trg2 = 1 Then
                ' The case 2 left neighbour must be exactly 30 pixels left at the same top, so
                ' triangle7_5 at left 70 matches a piece at left 40. Its "d" side is read with
                ' colour 3 or 4 and kept in chiffre3d for row 2 against chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                    If triangle7_5.left - 30 = ctrl2.left And triangle7_5.top = ctrl2.top Then
                                        'si la couleur permet le chiffrage de la case a droite
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled by the anchor match, so the
                                            ' rollback enables it again before moving it back.
                                            triangle7_5.top = triangle7_2.top
                                            triangle7_5.left = triangle7_2.left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ajoute triangle 3eme cas a droite
            If trg2 = 1 Then
                '3eme test
                'processus haut
                For f = 1 To 61
                    ' The case 2 lower neighbour uses the same exact 53-pixel test as case 1. It
                    ' fills the same chiffre4h field and sets trh2 for row 3.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                    If triangle7_5.top + 53 = ctrl3.top And triangle7_5.left = ctrl3.left Then
                                        'si la couleur permet le chiffrage de la case a droite
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle7_5.top = triangle7_2.top
                                            triangle7_5.left = triangle7_2.left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si se'est trois autres sont au meme endroit on les supprime
            For h = 1 To 61
                ' The stacking check is repeated because case 2 may have moved the piece to a new
                ' snapped spot since the first check ran.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle7_5.top = ctrl4.top And triangle7_5.left = ctrl4.left And ctrl4.name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.top = triangle7_2.top
                                    triangle7_5.left = triangle7_2.left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 2 window pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g
            ' in row 2, and chiffre4h with chiffre1b in row 3. Each pair follows the operand order
            ' rules shown for case 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.show()

                If operation = 1 Then
                    calcul.chiffre1.text = chiffre2g
                    calcul.chiffre2.text = chiffre1d
                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.text = chiffre2g
                        calcul.chiffre2.text = chiffre1d
                    Else
                        calcul.chiffre1.text = chiffre1d
                        calcul.chiffre2.text = chiffre2g
                    End If
                    calcul.signe1.text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.text = chiffre3d
                        calcul.chiffre4.text = chiffre1g
                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = ":"
                    End If
                End If
                ' Missing rows of case 2 are blanked and disabled the same way, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.text = "/"
                    calcul.chiffre4.text = "/"
                    calcul.resultat2.text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.text = "/"
                    calcul.chiffre6.text = "/"
                    calcul.resultat3.text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.text = "/"
                    calcul.total.Enabled = False
                End If
                ' Operand labels for case 2 follow the same chiffremultiple rule as case 1.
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
        '    end si trg1=0

        If trg1 = 0 And trg2 = 0 Then
            '7eme test


            For a = 1 To 61
                ' Case 3 runs only if neither side anchor matched. Here the piece is tested as
                ' sitting on top of a placed piece.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then

                                ' The "h" side of the candidate is read. The test below accepts a
                                ' top within 10 pixels of 53 above the candidate and a left within
                                ' 10 pixels of the candidate's. A candidate at top 300, left 100
                                ' takes drops with top 237 to 257 and left 90 to 110.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                '        'si la case est active et le triangle noir colle en dessous la case active (position x et position y, avec marge de errerur de 10)
                                If triangle7_5.top - ctrl.top + 53 <= 10 And triangle7_5.top - ctrl.top + 53 >= -10 And triangle7_5.left - ctrl.left <= 10 And triangle7_5.left - ctrl.left >= -10 Then
                                    'si la couleur permet le chiffrage de la case a droite
                                    If couleur = 2 Or couleur = 4 Then
                                        ' Colour 2 or 4 accepts the anchor. Its value goes to
                                        ' chiffre2h for row 1 against chiffre1b, and the piece
                                        ' snaps to exactly 53 pixels above the candidate at the
                                        ' same left.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        'colle le triangle noir a la case active
                                        triangle7_5.top = ctrl.top - 53
                                        triangle7_5.left = ctrl.left
                                        'rend la case inactive
                                        triangle7_5.Enabled = False
                                        ' trg3 = 1 follows the disabling just above. It selects
                                        ' the case 3 window and lets the counter rise.
                                        trg3 = 1

                                    Else
                                        ' An anchor side that may not be read sends the piece back
                                        ' to triangle7_2's position and ends the handler.
                                        triangle7_5.top = triangle7_2.top
                                        triangle7_5.left = triangle7_2.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '8eme test
            'processus gauche
            If trg3 = 1 Then
                ' The case 3 left neighbour must be exactly 30 pixels left at the same top. Its
                ' "d" side is read with colour 3 or 4 and kept in chiffre3d for row 2 against
                ' chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                    If triangle7_5.left - 30 = ctrl2.left And triangle7_5.top = ctrl2.top Then
                                        'si la couleur permet le chiffrage de la case a droite
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_5.top = triangle7_2.top
                                            triangle7_5.left = triangle7_2.left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si un triangle a ete ajouter a droite
            If trg3 = 1 Then
                '3eme test
                For f = 1 To 61
                    ' The case 3 right neighbour must be exactly 30 pixels to the right at the
                    ' same top. It is tested on its "g" side with colour 1 or 4, and a match also
                    ' sets trd3.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    '        'si la case est active et le triangle noir colle a la droite de la case active (position x et position y, avec marge de errerur de 10)
                                    If triangle7_5.left + 30 = ctrl3.left And triangle7_5.top = ctrl3.top Then
                                        'si la couleur permet le chiffrage de la case a droite
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle7_5.top = triangle7_2.top
                                            triangle7_5.left = triangle7_2.left
                                            triangle7_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si se'est trois autres sont au meme endroit on les supprime
            For h = 1 To 61
                ' The stacking check runs again for the spot chosen by case 3, with the same
                ' rollback.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle7_5.top = ctrl4.top And triangle7_5.left = ctrl4.left And ctrl4.name <> "triangle7_5" Then
                                    triangle7_5.Enabled = True
                                    triangle7_5.top = triangle7_2.top
                                    triangle7_5.left = triangle7_2.left
                                    triangle7_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 3 window shows chiffre2h against chiffre1b in row 1 and chiffre3d against
            ' chiffre1g in row 2 when trd3 is 1. Row 3 is keyed on trh3.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.show()

                If operation = 1 Then
                    calcul.chiffre1.text = chiffre2h
                    calcul.chiffre2.text = chiffre1b
                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.text = chiffre2h
                        calcul.chiffre2.text = chiffre1b
                    Else
                        calcul.chiffre1.text = chiffre1b
                        calcul.chiffre2.text = chiffre2h
                    End If
                    calcul.signe1.text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.text = chiffre3d
                        calcul.chiffre4.text = chiffre1g
                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.text = chiffre3d
                            calcul.chiffre4.text = chiffre1g
                        Else
                            calcul.chiffre3.text = chiffre1g
                            calcul.chiffre4.text = chiffre3d
                        End If
                        calcul.signe2.text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.text = chiffre4h
                        calcul.chiffre6.text = chiffre1b
                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.text = chiffre4h
                            calcul.chiffre6.text = chiffre1b
                        Else
                            calcul.chiffre5.text = chiffre1b
                            calcul.chiffre6.text = chiffre4h
                        End If
                        calcul.signe3.text = ":"
                    End If

                End If
                ' Absent rows in case 3 are blanked and disabled as in the other cases, keyed on
                ' trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.text = "/"
                    calcul.chiffre4.text = "/"
                    calcul.resultat2.text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.text = "/"
                    calcul.chiffre6.text = "/"
                    calcul.resultat3.text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.text = "/"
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


        ' The counter rises by one per accepted drop, however many rows the window got, and
        ' compteur shows the new count. Rejections that left through Exit Sub never reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.text = compteurtriangle
        End If

        ' A release that matched no anchor in any case, such as a drop in empty space, ends here.
        ' The piece goes back to triangle7_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_5.top = triangle7_2.top
            triangle7_5.left = triangle7_2.left
        End If

    End Sub


End Class
