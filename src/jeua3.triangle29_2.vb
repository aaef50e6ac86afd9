' Handles the mouse release of the draggable piece triangle29_2 on Panel1. A right click swaps it
' for triangle29_3; any other release tries to snap it beside an already placed (disabled)
' triangle and, when it fits, opens a calculseul form with arithmetic pairs built from the
' touching edges. Three placement modes are tried in order: the piece to the right of a placed
' triangle, to its left, then directly below it, and each later mode runs only when every earlier
' one found no snap. Within a mode the piece is first snapped, then further neighbours are sought
' at exact pixel offsets, then the drop is rejected if it sits on another placed even-numbered
' piece. Colour and number lookups go through shared fields (couleur1 before couleur_triangle and
' couleur after it; chiffre before chiffrage and chiffred, chiffreg or chiffreb after it), and an
' accepted drop raises compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle29_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_2.MouseUpEvent
        ' A right click hides this piece and brings triangle29_3 forward in its place. The placement
        ' checks below do not run for a right click.
        If e.button = 2 Then
            triangle29_2.Visible = False
            triangle29_3.Visible = True
            triangle29_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any button other than 2 still goes
        ' on to the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are form-level fields, so they are cleared on every release; a stale 1 from
        ' an earlier drop would otherwise open a calculation. The digit is the mode (1 right of a
        ' piece, 2 left of it, 3 below it); trg marks the snap itself and trd/trh mark the extra
        ' neighbours found afterwards.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The values this piece contributes: chiffre1g is paired with a neighbour touching its
        ' left side, chiffre1d with one touching its right side, and chiffre1h with the placed
        ' piece directly above it.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 7

        'Controle triangle gauche du triangle droit----------------------------------------------------------
        For a = 1 To 61
            ' Mode 1 begins. b takes 1, 3 and 5, so only odd-suffixed names such as triangle12_3
            ' are candidates; a generated name with no control behind it simply matches nothing in
            ' the inner loop.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 61 × 3 generated names triggers a full pass over Panel1.Controls to
                ' find the control with that name.
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A disabled control is treated as already placed, the same state this
                        ' handler gives the piece when it snaps. The drop counts only while the
                        ' piece's top is more than one triangle1_1 height above socle1's top;
                        ' lower drops never snap in any mode.
                        If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters, so Mid from position 9 keeps the
                            ' rest of the name: triangle12_3 gives 12_3 and couleur1 becomes
                            ' coul12_3d, the right-edge colour of that placed piece. A length of
                            ' 12 is longer than any suffix built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set immediately before this call and couleur is tested
                            ' right after it.
                            couleur_triangle()

                            ' Tolerance of ±10 pixels on each axis around the spot 30 pixels right
                            ' of the placed piece. Example: placed piece at Left 100, Top 200 and
                            ' drop at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5,
                            ' both in range, so the piece snaps to Left 130, Top 200.
                            If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left + 30) <= 10 And triangle29_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A right edge matches when its colour is 1 or 4. Across all
                                ' checks the left edge accepts 3, the bottom edge 2 and the right
                                ' edge 1, and 4 is accepted by every one of them.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre holding the colour name,
                                    ' and chiffred is read right after it; the value is kept as
                                    ' chiffre2d for the first calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' searches below use strict equality (Left + 30, Top − 53)
                                    ' instead of a tolerance.
                                    triangle29_2.Top = ctrl.Top
                                    triangle29_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; the rejection branches
                                    ' further down set Enabled back to True when they undo the
                                    ' snap.
                                    triangle29_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the piece goes back to triangle29_1's position
                                    ' and the handler ends with no form and no counter change.
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next

            Next
        Next

        'Controle triangle droit de triangle gauche----------------------------------------------------------
        If trg1 = 1 Then
            ' Runs only after a mode-1 snap, when the piece sits on exact coordinates, so it looks
            ' for a placed odd piece touching its right side.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same height. For example, with the piece at Left 130, Top 200,
                                ' only a placed piece at Left 160, Top 200 qualifies.
                                If triangle29_2.Left + 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then

                                    ' The neighbour's left-edge colour must be 3 or 4; its number
                                    ' becomes chiffre3g, which is later paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole drop. Enabled is
                                        ' restored because the snap above had cleared it.
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'Controle triangle du haut de triangle gauche
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The neighbour above must be exactly 53 pixels higher at the same
                                ' Left. For example, the piece at Top 200 needs one at Top 147.
                                If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then

                                    ' The bottom edge of the piece above must be colour 2 or 4;
                                    ' its number chiffre4b is paired with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'Controle relachement------------------------------------------------------------------------------
        For h = 1 To 61
            ' Overlap check for mode 1. i takes 2, 4 and 6, so it compares against placed
            ' even-suffixed pieces. It runs whether or not mode 1 snapped, and always before any
            ' form opens.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' Landing exactly on another placed even piece rejects the drop. The
                            ' name test stops the piece from matching itself, since it is disabled
                            ' after a snap and is one of the names generated here.
                            If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.name <> "triangle29_2" Then
                                triangle29_2.Enabled = True
                                triangle29_2.Top = triangle29_1.Top
                                triangle29_2.Left = triangle29_1.Left
                                triangle29_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        'Calcul----------------------------------------------------------------------------------------

        If trg1 = 1 Then
            ' This local form variable shadows the string field chiffre for the rest of this If
            ' block, so every chiffre.* below refers to the new form. A new form opens for each
            ' accepted drop, and Show returns at once, so the boxes are filled after the form is
            ' already visible.
            Dim chiffre As New calculseul
            chiffre.Show()

            ' operation selects the sign: 1 +, 2 −, 3 x, 4 :. Row one pairs the placed piece's
            ' right-edge number with this piece's left value.
            If operation = 1 Then
                chiffre.chiffre1.Text = chiffre2d
                chiffre.chiffre2.Text = chiffre1g
                chiffre.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative.
                ' chiffre2d = 5 against 3 gives 5 − 3, chiffre2d = 2 gives 3 − 2, and equal values
                ' fall to the Else branch with the piece's own value first.
                If chiffre2d > chiffre1g Then
                    chiffre.chiffre1.Text = chiffre2d
                    chiffre.chiffre2.Text = chiffre1g
                Else
                    chiffre.chiffre1.Text = chiffre1g
                    chiffre.chiffre2.Text = chiffre2d
                End If
                chiffre.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The order of the two factors is therefore picked at random, and Randomize
                ' reseeds the generator first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    chiffre.chiffre1.Text = chiffre2d
                    chiffre.chiffre2.Text = chiffre1g
                Else
                    chiffre.chiffre1.Text = chiffre1g
                    chiffre.chiffre2.Text = chiffre2d
                End If
                chiffre.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, with the larger one as
                ' dividend.
                If chiffre2d > chiffre1g Then
                    chiffre.chiffre1.Text = chiffre2d
                    chiffre.chiffre2.Text = chiffre1g
                Else
                    chiffre.chiffre1.Text = chiffre1g
                    chiffre.chiffre2.Text = chiffre2d
                End If
                chiffre.signe1.Text = ":"
            End If

            ' Row two exists only when a right neighbour was found; it pairs that neighbour's
            ' left-edge number with chiffre1d, using the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    chiffre.chiffre3.Text = chiffre3g
                    chiffre.chiffre4.Text = chiffre1d
                    chiffre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        chiffre.chiffre3.Text = chiffre3g
                        chiffre.chiffre4.Text = chiffre1d
                    Else
                        chiffre.chiffre3.Text = chiffre1d
                        chiffre.chiffre4.Text = chiffre3g
                    End If
                    chiffre.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        chiffre.chiffre3.Text = chiffre3g
                        chiffre.chiffre4.Text = chiffre1d
                    Else
                        chiffre.chiffre3.Text = chiffre1d
                        chiffre.chiffre4.Text = chiffre3g
                    End If
                    chiffre.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        chiffre.chiffre3.Text = chiffre3g
                        chiffre.chiffre4.Text = chiffre1d
                    Else
                        chiffre.chiffre3.Text = chiffre1d
                        chiffre.chiffre4.Text = chiffre3g
                    End If
                    chiffre.signe2.Text = ":"

                End If
            End If

            ' Row three exists only when the piece above was found; it pairs its bottom-edge
            ' number with chiffre1h, which is 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    chiffre.chiffre5.Text = chiffre4b
                    chiffre.chiffre6.Text = chiffre1h
                    chiffre.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        chiffre.chiffre5.Text = chiffre4b
                        chiffre.chiffre6.Text = chiffre1h
                    Else
                        chiffre.chiffre5.Text = chiffre1h
                        chiffre.chiffre6.Text = chiffre4b
                    End If
                    chiffre.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        chiffre.chiffre5.Text = chiffre4b
                        chiffre.chiffre6.Text = chiffre1h
                    Else
                        chiffre.chiffre5.Text = chiffre1h
                        chiffre.chiffre6.Text = chiffre4b
                    End If
                    chiffre.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        chiffre.chiffre5.Text = chiffre4b
                        chiffre.chiffre6.Text = chiffre1h
                    Else
                        chiffre.chiffre5.Text = chiffre1h
                        chiffre.chiffre6.Text = chiffre4b
                    End If
                    chiffre.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" and its result box is disabled, so only real pairs
            ' ask for an answer.
            If trd1 = 0 Then
                chiffre.chiffre3.Text = "/"
                chiffre.chiffre4.Text = "/"
                chiffre.resultat2.Text = "/"
                chiffre.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                chiffre.chiffre5.Text = "/"
                chiffre.chiffre6.Text = "/"
                chiffre.resultat3.Text = "/"
                chiffre.resultat3.Enabled = False
            End If

            ' With only the first row present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                chiffre.total.Text = "/"
                chiffre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand box of a shown row gets a prefix made from
            ' nombrechiffre, for example 4 gives "4 x". Rows without a neighbour get no prefix.
            If chiffremultiple = 1 Then
                chiffre.m1.Text = nombrechiffre & " x"
                chiffre.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    chiffre.m3.Text = nombrechiffre & " x"
                    chiffre.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    chiffre.m5.Text = nombrechiffre & " x"
                    chiffre.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        'Calcul----------------------------------------------------------------------------------------
        'Calcul----------------------------------------------------------------------------------------

        If trg1 = 0 Then
            'Controle triangle gauche-------------------------------------------------------------------
            For a = 1 To 61
                ' Mode 2 runs only when mode 1 found no snap. It looks for a placed odd piece
                ' whose left side the drop is near.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix g selects the placed piece's left-edge colour,
                                ' coul…g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10-pixel tolerance, now around the spot 30 pixels to the
                                ' left. Example: placed piece at Left 100, Top 200 and drop at
                                ' Left 75, Top 205 gives 75 − 70 = 5 and 5, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left - 30) <= 10 And triangle29_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The placed piece's left-edge number, chiffre2g, is
                                        ' paired with this piece's chiffre1d in row one.
                                        chiffre2g = chiffreg

                                        triangle29_2.Top = ctrl.Top
                                        triangle29_2.Left = ctrl.Left - 30
                                        triangle29_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, a mode-2 snap.
                                        gauche = 1

                                    Else
                                        ' Wrong colour: the piece returns home and the handler
                                        ' ends without a form.
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Controle triangle droit du triangle moyen------------------------------------------------------
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' After a mode-2 snap, a neighbour exactly 30 pixels further
                                    ' left is sought: piece at Left 70 needs one at Left 40, same
                                    ' Top. Its right-edge colour must be 1 or 4, and its number
                                    ' chiffre3d is paired with chiffre1g.
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatched left neighbour undoes the snap and
                                            ' re-enables the piece.
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            'Controle triangle du haut-----------------------------------------------------------------------
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' The search above is the same as in mode 1 and fills the same
                                    ' chiffre4b field; only one mode can snap per release, so the
                                    ' value is not mixed between modes.
                                    If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Overlap check for mode 2. It sits inside the mode-2 block, so it runs whenever mode
            ' 2 was tried, whether or not it snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'Calcul----------------------------------------------------------------------------------------
        'Calcul----------------------------------------------------------------------------------------

        If trg2 = 1 Then

            ' Same form layout as in mode 1; here row one is the placed piece's left-edge number
            ' with chiffre1d.
            Dim chiffre2 As New calculseul
            chiffre2.Show()

            ' Same operator choice and ordering rules as in mode 1, applied to chiffre2g and
            ' chiffre1d.
            If operation = 1 Then
                chiffre2.chiffre1.Text = chiffre2g
                chiffre2.chiffre2.Text = chiffre1d
                chiffre2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    chiffre2.chiffre1.Text = chiffre2g
                    chiffre2.chiffre2.Text = chiffre1d
                Else
                    chiffre2.chiffre1.Text = chiffre1d
                    chiffre2.chiffre2.Text = chiffre2g
                End If
                chiffre2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    chiffre2.chiffre1.Text = chiffre2g
                    chiffre2.chiffre2.Text = chiffre1d
                Else
                    chiffre2.chiffre1.Text = chiffre1d
                    chiffre2.chiffre2.Text = chiffre2g
                End If
                chiffre2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    chiffre2.chiffre1.Text = chiffre2g
                    chiffre2.chiffre2.Text = chiffre1d
                Else
                    chiffre2.chiffre1.Text = chiffre1d
                    chiffre2.chiffre2.Text = chiffre2g
                End If
                chiffre2.signe1.Text = ":"
            End If

            ' Row two: the left neighbour's right-edge number chiffre3d with this piece's
            ' chiffre1g.
            If trd2 = 1 Then
                If operation = 1 Then
                    chiffre2.chiffre3.Text = chiffre3d
                    chiffre2.chiffre4.Text = chiffre1g
                    chiffre2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        chiffre2.chiffre3.Text = chiffre3d
                        chiffre2.chiffre4.Text = chiffre1g
                    Else
                        chiffre2.chiffre3.Text = chiffre1g
                        chiffre2.chiffre4.Text = chiffre3d
                    End If
                    chiffre2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        chiffre2.chiffre3.Text = chiffre3d
                        chiffre2.chiffre4.Text = chiffre1g
                    Else
                        chiffre2.chiffre3.Text = chiffre1g
                        chiffre2.chiffre4.Text = chiffre3d
                    End If
                    chiffre2.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        chiffre2.chiffre3.Text = chiffre3d
                        chiffre2.chiffre4.Text = chiffre1g
                    Else
                        chiffre2.chiffre3.Text = chiffre1g
                        chiffre2.chiffre4.Text = chiffre3d
                    End If
                    chiffre2.signe2.Text = ":"

                End If

            End If

            ' Row three: the piece above, chiffre4b with chiffre1h, as in mode 1.
            If trh2 = 1 Then
                If operation = 1 Then
                    chiffre2.chiffre5.Text = chiffre4b
                    chiffre2.chiffre6.Text = chiffre1h
                    chiffre2.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        chiffre2.chiffre5.Text = chiffre4b
                        chiffre2.chiffre6.Text = chiffre1h
                    Else
                        chiffre2.chiffre5.Text = chiffre1h
                        chiffre2.chiffre6.Text = chiffre4b
                    End If
                    chiffre2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        chiffre2.chiffre5.Text = chiffre4b
                        chiffre2.chiffre6.Text = chiffre1h
                    Else
                        chiffre2.chiffre5.Text = chiffre1h
                        chiffre2.chiffre6.Text = chiffre4b
                    End If
                    chiffre2.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        chiffre2.chiffre5.Text = chiffre4b
                        chiffre2.chiffre6.Text = chiffre1h

                    Else
                        chiffre2.chiffre5.Text = chiffre1h
                        chiffre2.chiffre6.Text = chiffre4b
                    End If
                    chiffre2.signe3.Text = ":"

                End If
            End If

            ' Rows without a neighbour are filled with "/" and their result boxes disabled, as in
            ' mode 1.
            If trd2 = 0 Then
                chiffre2.chiffre3.Text = "/"
                chiffre2.chiffre4.Text = "/"
                chiffre2.resultat2.Text = "/"
                chiffre2.resultat2.Enabled = False
            End If

            If trh2 = 0 Then
                chiffre2.chiffre5.Text = "/"
                chiffre2.chiffre6.Text = "/"
                chiffre2.resultat3.Text = "/"
                chiffre2.resultat3.Enabled = False
            End If

            If trd2 = 0 And trh2 = 0 Then
                chiffre2.total.Text = "/"
                chiffre2.total.Enabled = False
            End If

            ' Same nombrechiffre prefixes, again only on rows that were actually filled.
            If chiffremultiple = 1 Then
                chiffre2.m1.Text = nombrechiffre & " x"
                chiffre2.m2.Text = nombrechiffre & " x"

                If trd2 = 1 Then
                    chiffre2.m3.Text = nombrechiffre & " x"
                    chiffre2.m4.Text = nombrechiffre & " x"
                End If

                If trh2 = 1 Then
                    chiffre2.m5.Text = nombrechiffre & " x"
                    chiffre2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'Calcul----------------------------------------------------------------------------------------
        'Calcul----------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Mode 3 runs only when neither side snap happened; the target is the spot directly
            ' below a placed odd piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix b selects the placed piece's bottom-edge colour.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The 53 appears to be one row of vertical spacing, and the
                                ' tolerance is ±10 pixels around it. Example: placed piece at Top
                                ' 100, Left 50 and drop at Top 158, Left 45 gives 158 − 100 − 53 =
                                ' 5 and 45 − 50 = −5, so the piece snaps to Top 153, Left 50.
                                If triangle29_2.Top - ctrl.Top - 53 <= 10 And triangle29_2.Top - ctrl.Top - 53 >= -10 And triangle29_2.Left - ctrl.Left <= 10 And triangle29_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The placed piece's bottom-edge number chiffre2b is
                                        ' paired with this piece's chiffre1h in row one.
                                        chiffre2b = chiffreb

                                        triangle29_2.Top = ctrl.Top + 53
                                        triangle29_2.Left = ctrl.Left
                                        triangle29_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' Wrong colour: the piece returns home and the handler
                                        ' ends.
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' After a mode-3 snap, a left neighbour is sought exactly 30 pixels to the left at
                ' the same Top. Its right edge must be colour 1 or 4, and its number chiffre3d
                ' goes to row two.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatched left neighbour undoes the snap and
                                            ' re-enables the piece.
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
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
                ' In this mode the piece above is the snap target itself, so the third search
                ' looks instead for a right neighbour. Its result is still flagged in trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The right neighbour must be exactly 30 pixels to the right
                                    ' at the same Top, with left-edge colour 3 or 4; its number
                                    ' chiffre4g is paired with chiffre1d.
                                    If triangle29_2.Left + 30 = ctrl3.Left And triangle29_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatched right neighbour undoes the snap and
                                            ' re-enables the piece.
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for mode 3; it runs whenever mode 3 was tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg3 = 1 Then


                ' Same form layout as the other modes; row one holds the placed piece's
                ' bottom-edge number with chiffre1h.
                Dim chiffre3 As New calculseul
                chiffre3.Show()

                ' Same operator choice and ordering rules, applied to chiffre2b and chiffre1h.
                If operation = 1 Then
                    chiffre3.chiffre1.Text = chiffre2b
                    chiffre3.chiffre2.Text = chiffre1h
                    chiffre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        chiffre3.chiffre1.Text = chiffre2b
                        chiffre3.chiffre2.Text = chiffre1h
                    Else
                        chiffre3.chiffre1.Text = chiffre1h
                        chiffre3.chiffre2.Text = chiffre2b
                    End If
                    chiffre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        chiffre3.chiffre1.Text = chiffre2b
                        chiffre3.chiffre2.Text = chiffre1h
                    Else
                        chiffre3.chiffre1.Text = chiffre1h
                        chiffre3.chiffre2.Text = chiffre2b
                    End If
                    chiffre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        chiffre3.chiffre1.Text = chiffre2b
                        chiffre3.chiffre2.Text = chiffre1h
                    Else
                        chiffre3.chiffre1.Text = chiffre1h
                        chiffre3.chiffre2.Text = chiffre2b
                    End If
                    chiffre3.signe1.Text = ":"
                End If

                ' Row two: the left neighbour's chiffre3d with chiffre1g, ordered per operation as
                ' before.
                If trd3 = 1 Then

                    If operation = 1 Then
                        chiffre3.chiffre3.Text = chiffre3d
                        chiffre3.chiffre4.Text = chiffre1g
                        chiffre3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            chiffre3.chiffre3.Text = chiffre3d
                            chiffre3.chiffre4.Text = chiffre1g
                        Else
                            chiffre3.chiffre3.Text = chiffre1g
                            chiffre3.chiffre4.Text = chiffre3d
                        End If
                        chiffre3.signe2.Text = ":"
                    End If


                End If




                ' Row three here holds the right neighbour, chiffre4g with chiffre1d, not a piece
                ' above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        chiffre3.chiffre5.Text = chiffre4g
                        chiffre3.chiffre6.Text = chiffre1d
                        chiffre3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            chiffre3.chiffre5.Text = chiffre4g
                            chiffre3.chiffre6.Text = chiffre1d
                        Else
                            chiffre3.chiffre5.Text = chiffre1d
                            chiffre3.chiffre6.Text = chiffre4g
                        End If
                        chiffre3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            chiffre3.chiffre5.Text = chiffre4g
                            chiffre3.chiffre6.Text = chiffre1d
                        Else
                            chiffre3.chiffre5.Text = chiffre1d
                            chiffre3.chiffre6.Text = chiffre4g
                        End If
                        chiffre3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            chiffre3.chiffre5.Text = chiffre4g
                            chiffre3.chiffre6.Text = chiffre1d
                        Else
                            chiffre3.chiffre5.Text = chiffre1d
                            chiffre3.chiffre6.Text = chiffre4g
                        End If
                        chiffre3.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are filled with "/" and their result boxes disabled, as
                ' in the other modes.
                If trd3 = 0 Then
                    chiffre3.chiffre3.Text = "/"
                    chiffre3.chiffre4.Text = "/"
                    chiffre3.resultat2.Text = "/"
                    chiffre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    chiffre3.chiffre5.Text = "/"
                    chiffre3.chiffre6.Text = "/"
                    chiffre3.resultat3.Text = "/"
                    chiffre3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    chiffre3.total.Text = "/"
                    chiffre3.total.Enabled = False
                End If

                ' Same nombrechiffre prefixes, only on filled rows.
                If chiffremultiple = 1 Then
                    chiffre3.m1.Text = nombrechiffre & " x"
                    chiffre3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        chiffre3.m3.Text = nombrechiffre & " x"
                        chiffre3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        chiffre3.m5.Text = nombrechiffre & " x"
                        chiffre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        'Calcul------------------------------------------------------------------------------------------------------
        'Calcul-------------------------------------------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode snapped, so the piece returns to triangle29_1's position. Reaching this
            ' point means no rejection branch ended the handler earlier.
            triangle29_2.Top = triangle29_1.Top
            triangle29_2.Left = triangle29_1.Left
        End If


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once per accepted drop, however many rows the form shows, and the
            ' compteur label displays it as text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub


End Class
