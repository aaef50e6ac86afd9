' Handles the release of the movable piece triangle27_5 in the solo game by trying to snap it next
' to a piece already laid on the board. It checks that the touching sides have compatible colours
' and, on success, opens a calculseul window built from the numbers on those sides. Three
' placements are tried in a fixed order: to the right of a board piece, then to its left, then
' above it. Each later placement runs only if the earlier ones did not snap, so at most one window
' opens per release. Any failed check sends the piece back to where triangle27_2 sits. Side
' colours and numbers come back through shared fields (couleur, chiffred, chiffreg, chiffreh)
' after couleur_triangle and chiffrage are called.
Partial Public Class seul
    Inherits Form

    '*************************************************************************************************************
    ' Gestion du triangle mobile de la version solo lorsqu'il est relâché sur l'écran de jeu
    '*************************************************************************************************************
    Private Sub triangle27_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_5.MouseUpEvent

        ' One form variable per placement kind. The three kinds exclude each other through the trg
        ' flags, so at most one of these is ever created in a single release.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul

        '****************************************************************
        ' Variable de vie des triangles 
        '****************************************************************

        If e.button = 2 Then
            ' The right button swaps this piece for triangle27_6 and brings it to the front. The
            ' placement checks below do not run for triangle27_5 after a right release.
            triangle27_5.Visible = False
            triangle27_6.Visible = True
            triangle27_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A button value other than 1 or 2 skips this and
        ' still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Flags are reset on every release. trgN marks that the piece snapped in placement N. trdN
        ' and trhN mark that a second or third neighbour was found for that placement. Together
        ' they decide which rows of the calculation window are filled, whether the counter moves
        ' and whether the piece is sent home at the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers carried by this piece on its three sides. chiffre1g pairs with a
        ' neighbour touching its left side, chiffre1d with one touching its right side, and
        ' chiffre1b with the piece whose h side faces it vertically. Every operation below
        ' combines one of these with the facing number of a board piece.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1b = 5

        '*************************************************************
        ' Traiter les combinaisons de triangle à gauche 
        ' Le triangle est sur l'axe central descendant, on cherche s'il y a un chiffre à gauche
        '*************************************************************
        For a = 1 To 61 Step 1
            ' Only names with an even second index (_2, _4, _6) are candidates here, for 61 x 3
            ' names in all. triangle27_5 has an odd index, so it can never match itself in this
            ' search.
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4". Each candidate name costs a
                ' full scan of Panel1.Controls, and a name with no control behind it is simply
                ' never matched.
                triangle = "triangle" & a & "_" & b

                ' Recherche le triangle concerné par son nom
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Ne traiter que les triangles qui sont disparus avop/pg/ph et activer cmb 
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". Asking for 12
                            ' characters just returns the rest of the name. The suffix d picks the
                            ' board piece's right side, which faces this piece when it sits to the
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call, and couleur is tested right
                            ' after it.
                            couleur_triangle()

                            ' Snap window: the drop point must lie within 10 pixels, on both axes,
                            ' of the spot 30 pixels right of the board piece at the same Top.
                            ' Example: board piece at Left 200, Top 100, dropped at Left 236, Top
                            ' 95: the offsets are 6 and -5, so it snaps to Left 230, Top 100.
                            If (triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left + 30) <= 10 And triangle27_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' A right side is accepted for couleur 3 or 4. Throughout the
                                ' method, value 4 is accepted for every side, 1 only for a g side,
                                ' 2 only for an h side and 3 only for a d side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side as couleur1 did. For a d side
                                    ' the number is then read from chiffred, for a g side from
                                    ' chiffreg and for an h side from chiffreh.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle27_5.Top = ctrl.Top
                                    triangle27_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as laid. Because of this, every
                                    ' later failure path that undoes the snap must set Enabled
                                    ' back to True.
                                    triangle27_5.Enabled = False
                                    ' trg1 = 1 unlocks the neighbour searches and the calculation
                                    ' window for this placement, and it blocks the other two
                                    ' placements. The loops keep running after a match; they do
                                    ' not stop at the first one.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle27_2's
                                    ' position and the handler ends. Enabled is left alone because
                                    ' this branch never cleared it.
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        '----------------------------------------
        ' Recherche le triangle à droite du chiffre
        '----------------------------------------

        If trg1 = 1 Then
            ' Right-neighbour search. It runs only after a snap, so the piece's coordinates are
            ' exact and plain equality is used instead of a 10-pixel window. Unlike the first
            ' search, it does not test the board height against socle1.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side of the neighbour faces this piece's right side, so it
                                ' will pair with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the piece snapped at Left 230, Top 100, the
                                ' neighbour must sit exactly at Left 260, Top 100.
                                If triangle27_5.Left + 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the partner of chiffre1d in the second
                                        ' row of the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undo the snap: restore the home position and Enabled,
                                        ' since the snap had disabled the piece. trg1 is still 1,
                                        ' but Exit Sub returns before it is read again, so no
                                        ' window opens and the counter does not move.
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '--------------------------------------
        ' Recherche le triangle au dessous du chiffre
        '--------------------------------------
        If trg1 = 1 Then
            ' Search for a neighbour below. The vertical step between rows is 53 pixels, so a
            ' piece at Top 100 looks for one at exactly Top 153 with the same Left.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h side of the neighbour below faces this piece and pairs
                                ' with chiffre1b.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes the partner of chiffre1b in the third
                                        ' row of the window.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right neighbour: home position,
                                        ' re-enabled, and the window is never opened.
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '--------------------------------------
        ' Réactiver le cmb du triangle qui est disparu
        '--------------------------------------

        For h = 1 To 61 Step 1
            ' Odd-index names (_1, _3, _5) form the same set triangle27_5 belongs to. The Name
            ' test below keeps the piece from matching itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                ' Recherche le triangle concerné par son nom
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If the piece sits exactly on another laid odd-index piece, the drop
                            ' is cancelled: the piece goes home re-enabled and the handler ends
                            ' before any window or counter update. This check runs whether or not
                            ' the snap above succeeded.
                            If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                triangle27_5.Enabled = True
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                triangle27_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A fresh window is opened for each successful drop. Show is non-modal, so this
            ' handler keeps filling the window's fields after it appears.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' Timer2 is started and valide set to "1" whenever a calculation window opens, in each
            ' of the three placements.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The sign written shows the meaning of each code: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Any other value leaves the operands and sign of this row
            ' unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 4 give 4 - 3. On a tie the else
                ' branch puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2 with
                ' equal odds. This only decides which factor is shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. Example: 4 and 7 give 7 : 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is built only when a right neighbour was found. It uses the same
            ' per-operation ordering rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the neighbour below (chiffre4h) with chiffre1b, using the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and have their result box disabled, so the player
            ' answers only the rows that exist. Row 1 always exists once trg1 = 1.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple = 1, each operand label of a present row gets the prefix
            ' nombrechiffre & " x". For example, nombrechiffre = 3 gives "3 x". m1/m2 belong to
            ' row 1, m3/m4 to row 2 and m5/m6 to row 3.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '*************************************************************
        ' Traiter les combinaisons de triangle à DROITE 
        ' Le triangle est sur l'axe central descendant, on cherche s'il y a un chiffre à gauche
        '*************************************************************
        If trg1 = 0 Then
            ' Mirror placement: the target spot is 30 pixels left of the board piece. It is tried
            ' only when the first placement did not snap.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Ne traiter que les triangles qui sont disparus avop/pg/ph et activer cmb 
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The g side of the board piece faces this piece's right side and
                                ' so pairs with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: board piece at Left 200, Top 100 gives a target of Left
                                ' 170. A drop at Left 165, Top 104 has offsets -5 and 4, so it
                                ' snaps to Left 170, Top 100.
                                If triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left - 30) <= 10 And triangle27_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 1 or 4 is accepted for the board piece's left
                                    ' side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_5.Top = ctrl.Top
                                        triangle27_5.Left = ctrl.Left - 30
                                        triangle27_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this placement, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        ' On a mismatch the piece goes home without changing
                                        ' Enabled, since it was never disabled on this path.
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '----------------------------------------
            ' Recherche le triangle à droite du chiffre
            '----------------------------------------

            If trg2 = 1 Then
                ' A further neighbour on the left must sit exactly 30 pixels left of the snapped
                ' piece. Example: piece at Left 170 needs a neighbour at Left 140. Its d side
                ' pairs with chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        ' Recherche le triangle concerné par son nom
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes the partner of chiffre1g in the
                                            ' second row of this window.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undo the snap: home position and Enabled restored;
                                            ' the window is never opened.
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '--------------------------------------
            ' Recherche le triangle au dessous du chiffre
            '--------------------------------------
            If trg2 = 1 Then
                ' Same search below as in the first placement: exactly 53 pixels lower, same Left,
                ' h side, paired with chiffre1b.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        ' Recherche le triangle concerné par son nom
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' Undo the snap on a colour mismatch below,
                                            ' re-enabling the piece before leaving.
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '--------------------------------------
            ' Réactiver le cmb du triangle qui est disparu
            '--------------------------------------

            For h = 1 To 61 Step 1
                ' Same overlap check as in the first placement; an exact overlap with another laid
                ' odd-index piece cancels the whole drop.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the second placement. Row 1 pairs chiffre2g, the board piece's left
            ' number, with this piece's right number chiffre1d.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger of the two first. Example: chiffre2g = 9 and
                    ' chiffre1d = 7 give 9 - 7.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This draw gives 1 or 2 with equal odds, choosing which factor is shown
                    ' first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the neighbour below with chiffre1b, using the same ordering rules.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are shown as "/" with their result boxes disabled, exactly as in
                ' the first window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                ' With only row 1 present, the total box is also disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Multiplier prefixes are added only for rows that are present, as in the first
                ' window.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '********************************************************************
        ' Traitement des combinaisons triangle sur l'axe horizontal
        '*******************************************************************

        If trg1 = 0 And trg2 = 0 Then
            ' Vertical placement, tried only when neither horizontal placement snapped. Here the
            ' piece is expected to sit directly above a board piece.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Ne traiter que les triangles qui sont disparus avop/pg/ph et activer cmb 
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The h side of the board piece faces this piece from below and
                                ' pairs with chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Here "Top - ctrl.Top + 53" is the distance from the spot 53
                                ' pixels above the board piece. Example: board piece at Top 200,
                                ' Left 80; a drop at Top 150, Left 84 gives 150 - 200 + 53 = 3 and
                                ' 4, both within 10, so it snaps.
                                If triangle27_5.Top - ctrl.Top + 53 <= 10 And triangle27_5.Top - ctrl.Top + 53 >= -10 And triangle27_5.Left - (ctrl.Left) <= 10 And triangle27_5.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snap exactly one row (53 pixels) above the board piece,
                                        ' at the same Left.
                                        triangle27_5.Top = ctrl.Top - 53
                                        triangle27_5.Left = ctrl.Left
                                        triangle27_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '----------------------------------------
            ' Recherche le triangle à droite du chiffre
            '----------------------------------------

            If trg3 = 1 Then
                ' A neighbour on the left must sit exactly 30 pixels left of the snapped piece, at
                ' the same Top. Its d side is checked for couleur 3 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        ' Recherche le triangle concerné par son nom
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Undo the snap on a colour mismatch: home position
                                            ' and Enabled restored before leaving.
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '--------------------------------------
            ' Recherche le triangle à gauche du chiffre
            '--------------------------------------
            If trg3 = 1 Then
                ' A neighbour on the right must sit exactly 30 pixels right of the snapped piece,
                ' at the same Top. Its g side is checked for couleur 1 or 4.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        ' Recherche le triangle concerné par son nom
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle27_5.Left + 30 = ctrl3.Left And triangle27_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Undo the snap, as for the left neighbour.
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '--------------------------------------
            ' Réactiver le cmb du triangle qui est disparu
            '--------------------------------------

            For h = 1 To 61 Step 1
                ' Same overlap check as in the other placements; an exact overlap cancels the drop
                ' before the window opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    ' Recherche le triangle concerné par son nom
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the vertical placement. Row 1 pairs the board piece's h number
            ' chiffre2h with chiffre1b.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the larger of chiffre2h and chiffre1b first.
                    ' For example, 5 and 8 give 8 - 5.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with chiffre1g when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" and a disabled result box. If both are missing,
                ' the total box is disabled as well.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Multiplier prefixes are added to present rows only, as in the other windows.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '*************************************************************************************************************
        ' gestion compteur triangle placé
        '*************************************************************************************************************

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up by one for each release that ends with a snap. Every early Exit
            ' Sub path skips this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        '*************************************************************************************************************
        ' gestion armée triangle si mal placé
        '*************************************************************************************************************

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No placement snapped, so the piece goes back to triangle27_2's position. Enabled is
            ' not touched, because none of the three snaps disabled it.
            triangle27_5.Top = triangle27_2.Top
            triangle27_5.Left = triangle27_2.Left
        End If

    End Sub

End Class
