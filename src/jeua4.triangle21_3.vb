' Resolves the drop of a draggable piece with a number and a color code on each side: it tries to
' snap the piece beside an already placed piece, checks that the touching sides' color codes fit,
' and then opens a calculseul window with one arithmetic row for each touching side. Three
' placements are tried in a fixed order: to the right of a placed piece, then to its left, then
' above it. Each later try runs only when no earlier one snapped. After the snap, exact-offset
' checks look for further placed neighbors 30 px to the side or 53 px below, and an overlap scan
' rejects a spot that another piece already holds. Side colors and numbers come from
' couleur_triangle and chiffrage, which are called without arguments and work through shared
' fields, so couleur1 or chiffre must be set just before each call. A rejected drop moves the
' piece back to triangle21_2's position, and a successful one increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The drop is decided by three exclusive tries, guarded by trg1, trg2 and trg3, each using a
    ''' different anchor side. A color mismatch or an overlap found along the way ends the handler
    ''' early with the piece sent back, so the counter update at the end is skipped.
    ''' </summary>
    Private Sub triangle21_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_3.MouseUpEvent 'lorsque le bouton de la souris est relâché
        ' The right button swaps this piece for triangle21_4: this one is hidden and the other is
        ' shown and brought to the front. The rest of the handler does not run for triangle21_3.
        If e.button = 2 Then
            triangle21_3.Visible = False
            triangle21_4.Visible = True
            ' BringToFront makes the swapped-in control draw above any overlapping controls in the
            ' panel.
            triangle21_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button ends the drag. The fit checks below run for any button but the right
        ' one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so every drop clears them first. Without
        ' this, a 1 left over from an earlier drop would skip later tries and fill rows for sides
        ' that no longer touch. Suffixes 1, 2 and 3 belong to the right-of, left-of and above
        ' tries, and the trd and trh flags mark a second and a third touching neighbor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side numbers: 2 on the left (g), 5 on the right (d) and 7 on
        ' the bottom (b). Each is paired in the calculseul window with the number on the facing
        ' side of a touching neighbor.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 7
        ' First try: find a placed anchor to whose right this piece was dropped. Names
        ' triangle{a}_{b} are built for a from 1 to 61 and b in 2, 4 and 6, which gives 183 names,
        ' and each one is looked up by a full scan of Panel1.Controls.
        For a = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as an anchor only if it is disabled, which is how a
                        ' snapped piece is marked below. Its Top must also lie higher than
                        ' socle1.Top minus one triangle1_1 height. The neighbor passes further
                        ' down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d", the
                            ' key for that anchor's right side. couleur_triangle is then called
                            ' and its outcome is read from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 px around the spot 30 px right of the anchor
                            ' at the same Top. Example: an anchor at Left 200, Top 100 and a drop
                            ' at Left 237, Top 95 give 237 − 230 = 7 and 95 − 100 = −5. Both are
                            ' inside the window, so the piece moves to Left 230, Top 100.
                            If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left + 30) <= 10 And triangle21_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right side accepts codes 1 and 4. Any other code on
                                ' an anchor inside the window rejects the whole drop at once,
                                ' without looking at further anchors.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage works on the key in chiffre and leaves the
                                    ' right-side number in chiffred. That number is copied to
                                    ' chiffre2d before a later chiffrage call can overwrite it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle21_3.Top = ctrl.Top
                                    triangle21_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The neighbor passes and
                                    ' the overlap scan both find placed pieces by Enabled = False.
                                    triangle21_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to triangle21_2's
                                    ' position. This pass never disabled it, so Enabled needs no
                                    ' reset.
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-neighbor check uses exact equality and relies on the snap above having aligned
        ' the piece. A placed piece at exactly Left + 30 and the same Top touches this piece's
        ' right side, so its left-side key (g) is read. Only names ending in _2, _4 or _6 are
        ' scanned.
        If trg1 = 1 Then
            For c = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this pass accepts a placed neighbor at any
                            ' height.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle21_3.Left + 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                    ' Left sides accept codes 2 and 4, right sides 1 and 4, and h
                                    ' sides 3 and 4, so code 4 fits every side in this handler.
                                    ' The neighbor's left number, chiffre3g, is later paired with
                                    ' this piece's right number, chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This mismatch happens after the piece was snapped and
                                        ' disabled, so it is re-enabled as well as moved back.
                                        ' Otherwise it would stay locked at its home position.
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        triangle21_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Below-neighbor check: a placed piece exactly 53 px lower at the same Left touches the
        ' bottom side. Its h key must give code 3 or 4, and its number chiffre4h is later paired
        ' with the bottom number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' For example, with this piece snapped to Top 100 and Left 230,
                                ' only a placed piece at Top 153 and Left 230 qualifies.
                                If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'sinon c'est le mauvais triangle si c'est semblable
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        triangle21_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap scan over names triangle{h}_{1,3,5}: if another disabled piece sits at exactly
        ' the same Top and Left, the drop is undone. The name test excludes triangle21_3 itself,
        ' since it matches h = 21 and i = 3 and is now disabled at this spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' When nothing snapped, the piece is still at the exact point where it
                            ' was dropped, so this fires only if that point coincides with a
                            ' placed piece.
                            If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                triangle21_3.Enabled = True
                                triangle21_3.Top = triangle21_2.Top
                                triangle21_3.Left = triangle21_2.Left
                                triangle21_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful try opens one calculseul window. Show returns at once, so the labels are
        ' filled after the window appears. Row 1 always pairs the anchor's right number,
        ' chiffre2d, with this piece's left number, chiffre1g. The operation value picks the sign:
        ' 1 is +, 2 is −, 3 is x and 4 is :. Any other value leaves row 1 without numbers.
        If trg1 = 1 Then
            Dim fenetre As New calculseul : fenetre.Show()
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first so the row does
                ' not ask for a negative result. With chiffre2d 3 and chiffre1g 2, the row reads 3
                ' − 2.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. This only swaps which operand is shown first, since
                ' multiplication gives the same product either way.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with the operand that compares
                ' greater placed first as the dividend.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbor was found. It pairs that neighbor's left
            ' number, chiffre3g, with this piece's right number, chiffre1d, using the same operand
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a below neighbor was found. It pairs chiffre4h with this
            ' piece's bottom number, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbor is filled with "/" and its result box is disabled so it
            ' cannot be answered. When neither row 2 nor row 3 is used, the total box is blanked
            ' and disabled too, leaving only row 1.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each used row get nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 makes m1 read "3 x". Rows 2 and 3 get
            ' the labels only when they are in use.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second try, reached only when the right-of try did not snap: the piece was dropped to
        ' the left of an anchor. It uses the same 183-name scan and the same socle1 height limit
        ' on anchors.
        If trg1 = 0 Then
            For a = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's left side faces this piece, so its g key is
                                ' read.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is ±10 px around the spot 30 px left of the anchor.
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 108 give 165 − 170 = −5 and 8, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left - 30) <= 10 And triangle21_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left side needs code 2 or 4. Its number,
                                    ' chiffre2g, is later paired with this piece's right number,
                                    ' chiffre1d. gauche is set only on this try and is not cleared
                                    ' at the start of the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_3.Top = ctrl.Top
                                        triangle21_3.Left = ctrl.Left - 30
                                        triangle21_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor check: a placed piece at exactly Left − 30 and the same Top touches
            ' this piece's left side. Its right key (d) must give code 1 or 4, and its number
            ' chiffre3d is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The below-neighbor check is the same as in the first try: exactly 53 px lower at the
            ' same Left, h key, codes 3 or 4, and chiffre4h paired with chiffre1b.
            If trg2 = 1 Then
                For f = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'sinon c'est le mauvais triangle si c'est semblable
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-position overlap scan as in the first try, run after this
            ' try's placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 for the left-of placement pairs the anchor's left number, chiffre2g, with this
            ' piece's right number, chiffre1d. Operand order and signs follow the same rules as in
            ' the first try's window.
            If trg2 = 1 Then
                Dim fenetre As New calculseul : fenetre.Show()
                If operation = 1 Then
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbor's right number, chiffre3d, with this piece's left
                ' number, chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the below neighbor's chiffre4h with the bottom number chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If
                ' As in the first window, rows without a neighbor are blanked with "/" and their
                ' result boxes disabled, and the total is disabled when both rows 2 and 3 are
                ' unused.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                ' The " x" prefixes are added for row 1 and for each row that is in use.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try, reached only when neither sideways try snapped: the piece was dropped above
        ' an anchor, and the anchor's h side faces this piece's bottom.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Top − ctrl.Top + 53 within ±10 means the piece's Top is within
                                ' 10 px of the anchor's Top − 53. Example: an anchor at Top 300,
                                ' Left 120 and a drop at Top 250, Left 125 give 250 − 300 + 53 = 3
                                ' and 5, so the piece snaps to Top 247, Left 120.
                                If triangle21_3.Top - ctrl.Top + 53 <= 10 And triangle21_3.Top - ctrl.Top + 53 >= -10 And triangle21_3.Left - ctrl.Left <= 10 And triangle21_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side needs code 3 or 4. Its number,
                                    ' chiffre2h, is later paired with this piece's bottom number,
                                    ' chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle21_3.Top = ctrl.Top - 53
                                        triangle21_3.Left = ctrl.Left
                                        triangle21_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_3.Top = triangle21_2.Top
                                        triangle21_3.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor check at exactly Left − 30 and the same Top: the d key must give code
            ' 1 or 4, the number goes to chiffre3d, and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-neighbor check at exactly Left + 30 and the same Top: the g key must give code
            ' 2 or 4. A match sets trd3, the same flag the left-neighbor check uses.
            If trg3 = 1 Then
                For f = 1 To 61 'Ce qui suit sert à controler le bon triangle pour l'assemblage
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle21_3.Left + 30 = ctrl3.Left And triangle21_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_3.Top = triangle21_2.Top
                                            triangle21_3.Left = triangle21_2.Left
                                            triangle21_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-position overlap scan as in the other tries.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 for the above placement pairs the anchor's h number, chiffre2h, with this
            ' piece's bottom number, chiffre1b.
            If trg3 = 1 Then
                Dim fenetre As New calculseul : fenetre.Show()
                If operation = 1 Then
                    fenetre.chiffre1.Text = chiffre2h
                    fenetre.chiffre2.Text = chiffre1b
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = ":"
                End If
                ' When trd3 is set, row 2 pairs chiffre3d with this piece's left number,
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked and disabled by the same rules as in the
                ' first two windows.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Only drops that snapped and passed every check reach this point, because every rejection
        ' leaves through Exit Sub. compteur shows the running count of placed pieces.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No try snapped, so the piece returns to triangle21_2's position. It was never disabled,
        ' so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_3.Top = triangle21_2.Top
            triangle21_3.Left = triangle21_2.Left
        End If
    End Sub
End Class
