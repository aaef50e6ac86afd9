' Handles the release of the draggable piece triangle31_1 on Panel1. A right click swaps it for
' triangle31_2. Otherwise the code tries to snap the piece beside an already placed triangle whose
' facing edge has an accepted colour code. Anchors are tried in a fixed order: a piece to its
' left, then a piece to its right, then a piece below, and each later search runs only when the
' earlier ones set no flag. After a snap, exact-position searches gather the numbers of other
' touching edges into form-level fields, an occupancy check can undo the drop, and a calculseul
' window shows one operation row per matched edge. Rejected drops return the piece to
' triangle31_2's position, and accepted ones increment compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results pass through form-level fields shared with couleur_triangle and chiffrage, so the
    ''' order of the blocks below matters: each later block reads the flags written by earlier ones.
    ''' </summary>
    Private Sub triangle31_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_1.MouseUpEvent
        ' The right button swaps in triangle31_2 and returns, so the snap search below does not run.
        If e.button = 2 Then '//bouton droit de la souris enfonce
            triangle31_1.Visible = False
            ' triangle31_2 is also the home position that every rejected drop below copies back
            ' into triangle31_1.
            triangle31_2.Visible = True
            ' BringToFront keeps the swapped-in piece above any overlapping control in Panel1.
            triangle31_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then '//bouton gauche de la souris enfonce
            ' Only a left release clears _mouseDown; the field lives outside this method and marks
            ' the drag as finished.
            _mouseDown = False
        End If
        ' All nine flags are reset on every release because they are form-level fields and would
        ' otherwise carry matches over from the previous drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Edge numbers of this piece: chiffre1g for its left edge, chiffre1d for its right edge
        ' and chiffre1b for its bottom edge, each later paired with the number of the neighbour
        ' edge it touches.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8
        '    Trg1 est recherche de tout haut a droite du triangle
        '    trd1 est recherche de tout haut a gauche du triangle
        '    Trh1 est recherche de tout bas a droite du triangle
        '    Trg2 est recherche de toute a gauche du triangle
        '    trd2 est recherche de toute a droite du triangle
        '    Trh2 est recherche de toute en bas du triangle
        '    trg3 est recherche de toute en haut du triangle
        '    Trd3 est recherche de toute droite du triangle
        '    Trh3 est recherche de toute basse du triangle
        '    recherche haut droite et exec

        For a = 1 To 61
            ' Only even suffixes (_2, _4, _6) are tried as anchors, while odd ones are checked
            ' later only as occupants of the target cell. Example: a = 7 and b = 4 build the name
            ' triangle7_4.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a.ToString & "_" & b.ToString
                ' Panel1.Controls is scanned again for every candidate name, which makes 61 × 3
                ' full passes over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed (disabled) and have its Top above
                        ' socle1.Top minus one triangle height, so controls at or below that line
                        ' never serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle7_4 gives the key "coul7_4d". couleur_triangle is called
                            ' with that key in couleur1, and its result is read back from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap window of ±10 pixels around the cell 30 px right of the
                            ' candidate on the same top. Example: a candidate at Left 110, Top 100
                            ' and a drop at Left 146, Top 95 give differences 6 and -5, both
                            ' inside, so the piece snaps to Left 140, Top 100.
                            If (triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10) And (triangle31_1.Left - (ctrl.Left + 30) <= 10 And triangle31_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' For the candidate's right-edge key, only colour codes 2 and 4
                                ' are accepted; any other code rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same key in chiffre and returns
                                    ' the neighbour's edge number through chiffred. That number is
                                    ' kept in chiffre2d for row 1 of the window.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle31_1.Top = ctrl.Top
                                    triangle31_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' searches require of anchors, so later drops of other pieces
                                    ' can attach to it.
                                    triangle31_1.Enabled = False
                                    trg1 = 1 '//on affecte 1 a trg1 si le triangle est retrouver
                                Else
                                    ' A colour mismatch sends the piece back home. Exit Sub also
                                    ' skips every later search, the window and the counter.
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '    recherche haut gauche et exec
        If trg1 = 1 Then
            ' The right-neighbour search uses exact equality instead of the ±10 window because the
            ' piece now sits on snapped coordinates, and it applies no height limit against
            ' socle1.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c.ToString & "_" & d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' A placed even triangle exactly 30 px further right on the same
                                ' row touches this piece's right edge. Its left-edge key ("g")
                                ' must have colour 3 or 4.
                                If (triangle31_1.Left + 30 = ctrl2.Left) And (triangle31_1.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's left-edge number is kept in chiffre3g
                                        ' and paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' After a successful snap, a rejection must also set
                                        ' Enabled back to True, because the snap disabled the
                                        ' piece and it would otherwise stay marked as placed.
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '    recherche haut bas et exec
        If trg1 = 1 Then
            ' A placed piece 53 px lower with the same Left touches this piece's bottom edge. Its
            ' top-edge key ("h") needs colour 1 or 4, and its number becomes chiffre4h for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f.ToString & "_" & g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If (triangle31_1.Top + 53 = ctrl3.Top) And (triangle31_1.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over odd suffixes (_1, _3, _5): if a placed odd triangle already sits
        ' exactly where the piece now is, the drop is undone. It also runs when no snap happened,
        ' and then only an exact overlap at the drop point triggers it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h.ToString & "_" & i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ''    recherche triangle vide et exec
                            If (triangle31_1.Top = ctrl4.Top) And (triangle31_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle31_1" Then
                                triangle31_1.Enabled = True
                                triangle31_1.Top = triangle31_2.Top
                                triangle31_1.Left = triangle31_2.Left

                                triangle31_1.Enabled = True
                                ' Exit Sub here stops the window and counter updates even when
                                ' trg1 is already 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '    affiche de la fenetre 1

        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each accepted placement, and its
            ' controls are filled after Show.
            Dim calculan As calculseul '//declaration de la fenetre ou calcul
            calculan = New calculseul '//active la fenetre
            calculan.Show() '//affiche de la fenetre
            ' operation selects the exercise by the sign written to signe1: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves row 1 empty.
            If operation = 1 Then
                calculan.chiffre1.Text = chiffre2d
                calculan.chiffre2.Text = chiffre1g
                calculan.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. Example: chiffre2d = 3 and
                ' chiffre1g = 2 show 3 - 2.
                If chiffre2d > chiffre1g Then
                    calculan.chiffre1.Text = chiffre2d
                    calculan.chiffre2.Text = chiffre1g
                Else
                    calculan.chiffre1.Text = chiffre1g
                    calculan.chiffre2.Text = chiffre2d
                End If
                calculan.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance, picking which factor appears first. Randomize reseeds
                ' from the system timer on each call.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculan.chiffre1.Text = chiffre2d
                    calculan.chiffre2.Text = chiffre1g
                Else
                    calculan.chiffre1.Text = chiffre1g
                    calculan.chiffre2.Text = chiffre2d
                End If
                calculan.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, with the larger value as dividend.
                If chiffre2d > chiffre1g Then
                    calculan.chiffre1.Text = chiffre2d
                    calculan.chiffre2.Text = chiffre1g
                Else
                    calculan.chiffre1.Text = chiffre1g
                    calculan.chiffre2.Text = chiffre2d
                End If
                calculan.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's left-edge number chiffre3g with this piece's
            ' right-edge number chiffre1d, and is filled only when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculan.chiffre3.Text = chiffre3g
                    calculan.chiffre4.Text = chiffre1d
                    calculan.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculan.chiffre3.Text = chiffre3g
                        calculan.chiffre4.Text = chiffre1d
                    Else
                        calculan.chiffre3.Text = chiffre1d
                        calculan.chiffre4.Text = chiffre3g
                    End If
                    calculan.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculan.chiffre3.Text = chiffre3g
                        calculan.chiffre4.Text = chiffre1d
                    Else
                        calculan.chiffre3.Text = chiffre1d
                        calculan.chiffre4.Text = chiffre3g
                    End If
                    calculan.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculan.chiffre3.Text = chiffre3g
                        calculan.chiffre4.Text = chiffre1d
                    Else
                        calculan.chiffre3.Text = chiffre1d
                        calculan.chiffre4.Text = chiffre3g
                    End If
                    calculan.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's top-edge number chiffre4h with this piece's
            ' bottom-edge number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculan.chiffre5.Text = chiffre4h
                    calculan.chiffre6.Text = chiffre1b
                    calculan.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculan.chiffre5.Text = chiffre4h
                        calculan.chiffre6.Text = chiffre1b
                    Else
                        calculan.chiffre5.Text = chiffre1b
                        calculan.chiffre6.Text = chiffre4h
                    End If
                    calculan.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculan.chiffre5.Text = chiffre4h
                        calculan.chiffre6.Text = chiffre1b
                    Else
                        calculan.chiffre5.Text = chiffre1b
                        calculan.chiffre6.Text = chiffre4h
                    End If
                    calculan.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculan.chiffre5.Text = chiffre4h
                        calculan.chiffre6.Text = chiffre1b
                    Else
                        calculan.chiffre5.Text = chiffre1b
                        calculan.chiffre6.Text = chiffre4h
                    End If
                    calculan.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" and has its result box disabled, so only
            ' rows for touching edges can be answered.
            If trd1 = 0 Then
                calculan.chiffre3.Text = "/"
                calculan.chiffre4.Text = "/"
                calculan.resultat2.Text = "/"
                calculan.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculan.chiffre5.Text = "/"
                calculan.chiffre6.Text = "/"
                calculan.resultat3.Text = "/"
                calculan.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' extra row it stays enabled.
            If (trd1 = 0) And (trh1 = 0) Then
                calculan.total.Text = "/"
                calculan.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x"
            ' (for example "10 x"). m1 and m2 are always set, and the other pairs only for rows
            ' that exist.
            If chiffremultiple = 1 Then
                calculan.m1.Text = nombrechiffre & " x"
                calculan.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculan.m3.Text = nombrechiffre & " x"
                    calculan.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculan.m5.Text = nombrechiffre & " x"
                    calculan.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'recherche haut gauche et exec avec trg1 a 0 donc absent
        If trg1 = 0 Then
            ' This branch runs only when no left anchor was found. The candidate must lie to the
            ' right so that the piece ends 30 px to its left, and the candidate's left-edge key
            ' must have colour 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a.ToString & "_" & b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same ±10 window, centred on ctrl.Left - 30. Example: a candidate
                                ' at Left 200 and a drop at Left 165 give 165 - 170 = -5, which is
                                ' inside, so the piece snaps to Left 170.
                                If (triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10) And (triangle31_1.Left - (ctrl.Left - 30) <= 10 And triangle31_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This neighbour's left edge touches the piece's right
                                        ' edge, so its number is kept in chiffre2g and paired with
                                        ' chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle31_1.Top = ctrl.Top
                                        triangle31_1.Left = ctrl.Left - 30
                                        triangle31_1.Enabled = False
                                        trg2 = 1  '//on premier placement rentrer dans la gauche
                                        gauche = 1  '//on retrouve dans la gauche
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '    recherche haut gauche et exec
            If trg2 = 1 Then
                ' Looks for a second placed piece 30 px further left, touching this piece's left
                ' edge. Its right-edge key needs colour 2 or 4, and its number goes to chiffre3d,
                ' paired with chiffre1g in row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c.ToString & "_" & d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle31_1.Left - 30 = ctrl2.Left) And (triangle31_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '    recherche haut bas et exec
            If trg2 = 1 Then
                ' The below-neighbour search works as in the first branch, filling chiffre4h and
                ' setting trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f.ToString & "_" & g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If (triangle31_1.Top + 53 = ctrl3.Top) And (triangle31_1.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated because this branch may have moved the piece to a
            ' different cell.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h.ToString & "_" & i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ''    recherche triangle vide et exec
                                If (triangle31_1.Top = ctrl4.Top) And (triangle31_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle31_1" Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '    affiche de la fenetre 2

            If trg2 = 1 Then
                ' Second window: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
                ' chiffre1g, row 3 is chiffre4h with chiffre1b, and each operation uses the same
                ' ordering rules as the first window.
                Dim calculan2 As calculseul '//declaration de la fenetre ou calcul
                calculan2 = New calculseul '//active la fenetre
                calculan2.Show() '//affiche de la fenetre
                If operation = 1 Then
                    calculan2.chiffre1.Text = chiffre2g
                    calculan2.chiffre2.Text = chiffre1d
                    calculan2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculan2.chiffre1.Text = chiffre2g
                        calculan2.chiffre2.Text = chiffre1d
                    Else
                        calculan2.chiffre1.Text = chiffre1d
                        calculan2.chiffre2.Text = chiffre2g
                    End If
                    calculan2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculan2.chiffre1.Text = chiffre2g
                        calculan2.chiffre2.Text = chiffre1d
                    Else
                        calculan2.chiffre1.Text = chiffre1d
                        calculan2.chiffre2.Text = chiffre2g
                    End If
                    calculan2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculan2.chiffre1.Text = chiffre2g
                        calculan2.chiffre2.Text = chiffre1d
                    Else
                        calculan2.chiffre1.Text = chiffre1d
                        calculan2.chiffre2.Text = chiffre2g
                    End If
                    calculan2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculan2.chiffre3.Text = chiffre3d
                        calculan2.chiffre4.Text = chiffre1g
                        calculan2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculan2.chiffre3.Text = chiffre3d
                            calculan2.chiffre4.Text = chiffre1g
                        Else
                            calculan2.chiffre3.Text = chiffre1g
                            calculan2.chiffre4.Text = chiffre3d
                        End If
                        calculan2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculan2.chiffre3.Text = chiffre3d
                            calculan2.chiffre4.Text = chiffre1g
                        Else
                            calculan2.chiffre3.Text = chiffre1g
                            calculan2.chiffre4.Text = chiffre3d
                        End If
                        calculan2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculan2.chiffre3.Text = chiffre3d
                            calculan2.chiffre4.Text = chiffre1g
                        Else
                            calculan2.chiffre3.Text = chiffre1g
                            calculan2.chiffre4.Text = chiffre3d
                        End If
                        calculan2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculan2.chiffre5.Text = chiffre4h
                        calculan2.chiffre6.Text = chiffre1b
                        calculan2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculan2.chiffre5.Text = chiffre4h
                            calculan2.chiffre6.Text = chiffre1b
                        Else
                            calculan2.chiffre5.Text = chiffre1b
                            calculan2.chiffre6.Text = chiffre4h
                        End If
                        calculan2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculan2.chiffre5.Text = chiffre4h
                            calculan2.chiffre6.Text = chiffre1b
                        Else
                            calculan2.chiffre5.Text = chiffre1b
                            calculan2.chiffre6.Text = chiffre4h
                        End If
                        calculan2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculan2.chiffre5.Text = chiffre4h
                            calculan2.chiffre6.Text = chiffre1b
                        Else
                            calculan2.chiffre5.Text = chiffre1b
                            calculan2.chiffre6.Text = chiffre4h
                        End If
                        calculan2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled exactly as in the first window.
                If trd2 = 0 Then
                    calculan2.chiffre3.Text = "/"
                    calculan2.chiffre4.Text = "/"
                    calculan2.resultat2.Text = "/"
                    calculan2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculan2.chiffre5.Text = "/"
                    calculan2.chiffre6.Text = "/"
                    calculan2.resultat3.Text = "/"
                    calculan2.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    calculan2.total.Text = "/"
                    calculan2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculan2.m1.Text = nombrechiffre & " x"
                    calculan2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculan2.m3.Text = nombrechiffre & " x"
                        calculan2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculan2.m5.Text = nombrechiffre & " x"
                        calculan2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ''    recherche haut gauche et exe avec trg1/2 a 0 donc absent
        If trg1 = 0 And trg2 = 0 Then
            ' Reached only when neither side search snapped. The candidate must lie about 53 px
            ' below the drop at the same Left, and its top-edge key ("h") must have colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a.ToString & "_" & b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' triangle31_1.Top - ctrl.Top + 53 measures the distance from the
                                ' cell directly above the candidate. Example: a candidate at Top
                                ' 300 and a drop at Top 250 give 250 - 300 + 53 = 3, which is
                                ' inside ±10, so the piece snaps to Top 247.
                                If (triangle31_1.Top - ctrl.Top + 53 <= 10 And triangle31_1.Top - ctrl.Top + 53 >= -10) And (triangle31_1.Left - ctrl.Left <= 10 And triangle31_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The candidate's top edge touches the piece's bottom
                                        ' edge, so its number is kept in chiffre2h and paired with
                                        ' chiffre1b in row 1 of the third window.
                                        chiffre2h = chiffreh
                                        triangle31_1.Top = ctrl.Top - 53
                                        triangle31_1.Left = ctrl.Left
                                        triangle31_1.Enabled = False
                                        trg3 = 1 '//on premier placement rentrer en bas
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '    recherche bas gauche et exec
            If trg3 = 1 Then
                ' Looks for a placed piece 30 px to the left on the snapped row. A right-edge key
                ' with colour 2 or 4 fills chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c.ToString & "_" & d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle31_1.Left - 30 = ctrl2.Left) And (triangle31_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '    recherche bas bas et exec
            If trg3 = 1 Then
                ' Looks for a placed piece 30 px to the right on the snapped row. A left-edge key
                ' with colour 3 or 4 fills chiffre3g and also sets trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f.ToString & "_" & g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle31_1.Left + 30 = ctrl3.Left) And (triangle31_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated for the cell chosen by this branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h.ToString & "_" & i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ''    recherche triangle vide et exec
                                If (triangle31_1.Top = ctrl4.Top) And (triangle31_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle31_1" Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '    affiche de la fenetre 3

            If trg3 = 1 Then
                ' Third window: row 1 pairs chiffre2h with chiffre1b, row 2 uses chiffre3d with
                ' chiffre1g whenever trd3 is 1, and row 3 is filled only when trh3 is 1.
                Dim calculan3 As calculseul '//declaration de la fenetre ou calcul
                calculan3 = New calculseul '//active la fenetre
                calculan3.Show() '//affiche de la fenetre
                If operation = 1 Then
                    calculan3.chiffre1.Text = chiffre2h
                    calculan3.chiffre2.Text = chiffre1b
                    calculan3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculan3.chiffre1.Text = chiffre2h
                        calculan3.chiffre2.Text = chiffre1b
                    Else
                        calculan3.chiffre1.Text = chiffre1b
                        calculan3.chiffre2.Text = chiffre2h
                    End If
                    calculan3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculan3.chiffre1.Text = chiffre2h
                        calculan3.chiffre2.Text = chiffre1b
                    Else
                        calculan3.chiffre1.Text = chiffre1b
                        calculan3.chiffre2.Text = chiffre2h
                    End If
                    calculan3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculan3.chiffre1.Text = chiffre2h
                        calculan3.chiffre2.Text = chiffre1b
                    Else
                        calculan3.chiffre1.Text = chiffre1b
                        calculan3.chiffre2.Text = chiffre2h
                    End If
                    calculan3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculan3.chiffre3.Text = chiffre3d
                        calculan3.chiffre4.Text = chiffre1g
                        calculan3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculan3.chiffre3.Text = chiffre3d
                            calculan3.chiffre4.Text = chiffre1g
                        Else
                            calculan3.chiffre3.Text = chiffre1g
                            calculan3.chiffre4.Text = chiffre3d
                        End If
                        calculan3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculan3.chiffre3.Text = chiffre3d
                            calculan3.chiffre4.Text = chiffre1g
                        Else
                            calculan3.chiffre3.Text = chiffre1g
                            calculan3.chiffre4.Text = chiffre3d
                        End If
                        calculan3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculan3.chiffre3.Text = chiffre3d
                            calculan3.chiffre4.Text = chiffre1g
                        Else
                            calculan3.chiffre3.Text = chiffre1g
                            calculan3.chiffre4.Text = chiffre3d
                        End If
                        calculan3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculan3.chiffre5.Text = chiffre4h
                        calculan3.chiffre6.Text = chiffre1b
                        calculan3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculan3.chiffre5.Text = chiffre4h
                            calculan3.chiffre6.Text = chiffre1b
                        Else
                            calculan3.chiffre5.Text = chiffre1b
                            calculan3.chiffre6.Text = chiffre4h
                        End If
                        calculan3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculan3.chiffre5.Text = chiffre4h
                            calculan3.chiffre6.Text = chiffre1b
                        Else
                            calculan3.chiffre5.Text = chiffre1b
                            calculan3.chiffre6.Text = chiffre4h
                        End If
                        calculan3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculan3.chiffre5.Text = chiffre4h
                            calculan3.chiffre6.Text = chiffre1b
                        Else
                            calculan3.chiffre5.Text = chiffre1b
                            calculan3.chiffre6.Text = chiffre4h
                        End If
                        calculan3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the other two windows.
                If trd3 = 0 Then
                    calculan3.chiffre3.Text = "/"
                    calculan3.chiffre4.Text = "/"
                    calculan3.resultat2.Text = "/"
                    calculan3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculan3.chiffre5.Text = "/"
                    calculan3.chiffre6.Text = "/"
                    calculan3.resultat3.Text = "/"
                    calculan3.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    calculan3.total.Text = "/"
                    calculan3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculan3.m1.Text = nombrechiffre & " x"
                    calculan3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculan3.m3.Text = nombrechiffre & " x"
                        calculan3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculan3.m5.Text = nombrechiffre & " x"
                        calculan3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows by one per accepted placement, since rejected drops leave earlier
        ' through Exit Sub. Assigning the number to compteur.Text relies on Visual Basic's
        ' implicit conversion to String.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor found, the piece returns home. It stays enabled because only a snap ever
        ' disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_1.Top = triangle31_2.Top
            triangle31_1.Left = triangle31_2.Left
        End If
    End Sub

End Class
