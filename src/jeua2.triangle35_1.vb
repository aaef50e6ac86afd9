' Handles the drop of one triangular tile on the grid inside Panel1. The tile snaps beside a tile
' already placed there, the colour codes on the touching edges are checked, and a calculseul
' exercise is built from the edge numbers. Three placements are tried in turn: to the right of an
' anchor, to its left, then above it. Each later attempt runs only when the earlier ones found no
' anchor. Data moves through shared fields: a name is written to couleur1 or chiffre,
' couleur_triangle or chiffrage is called, then couleur, chiffred, chiffreg or chiffreh is read
' back, so each assignment must come before its call.
Imports System.Math

Partial Public Class jeua2
    ''' <summary>
    ''' This handles the release of triangle35_1. A right click swaps it for triangle35_2. Every
    ''' other release then tries to snap it next to a placed tile, checks the touching edge colours,
    ''' opens a calculseul exercise for each matching pair and counts the placement.
    ''' </summary>
    Private Sub triangle35_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_1.MouseUpEvent
        ' A right click hides this tile and shows triangle35_2 on top. The rest of the handler does
        ' not run afterwards.
        If e.button = 2 Then
            triangle35_1.Visible = False
            triangle35_2.Visible = True
            triangle35_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The right button has already left the handler,
        ' and any other button code falls through to the placement logic with _mouseDown
        ' unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between calls.
        ' Resetting them on every release stops a pair matched on an earlier drop from deciding
        ' which rows and counters this drop fills. trg* marks the anchor pair, trd* the side
        ' neighbour and trh* the tile below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0



        ' Fixed numbers on this tile's own edges, reset on each release: 4 on the left, 3 on the
        ' right, 9 on the bottom. Each one is paired with the number on the edge of the neighbour
        ' that touches it, for example chiffre1g with a left anchor's right-edge number.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 9


        ' Builds every name "triangleN_S" for N from 1 to 61 and S in 2, 4, 6, which is 183 names,
        ' and searches Panel1.Controls for each. Only even-suffixed tiles can serve as anchors, so
        ' this tile, whose name ends in _1, never matches itself here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b ' triangle2_4
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile that has been placed; this handler disables
                        ' triangle35_1 itself once it snaps. The Top test keeps only tiles lying
                        ' at least one tile height above socle1, so tiles still waiting on the
                        ' base strip are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' le triangle n'a pas bougé
                            ' Mid from position 9 takes everything after the eight letters of
                            ' "triangle", so "triangle2_4" gives couleur1 = "coul2_4d". The "d"
                            ' suffix asks for the anchor's right edge, and couleur_triangle must
                            ' run after this assignment for couleur to belong to that edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target is the anchor's Left + 30 on the same Top, with 10 pixels
                            ' of tolerance each way. Example: an anchor at Left 100, Top 200 and a
                            ' drop at 137, 195 give offsets 7 and -5, which are accepted. A drop
                            ' at 142 gives 12 and is ignored.
                            If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And (triangle35_1.Left - (ctrl.Left + 30)) <= 10 And (triangle35_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's right-edge colour code must be 1 or 4 to fit this
                                ' tile's left edge. Any other code sends the tile back
                                ' immediately.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is driven by the same edge name and is read back
                                    ' through chiffred, which becomes the first operand of the
                                    ' first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred ' chiffre2 droite
                                    ' Snapping writes exact coordinates, so the neighbour checks
                                    ' below can compare positions with plain equality. Disabling
                                    ' the tile marks it as placed for the later scans.
                                    triangle35_1.Top = ctrl.Top
                                    triangle35_1.Left = ctrl.Left + 30
                                    triangle35_1.Enabled = False
                                    trg1 = 1

                                Else ' bon répertoire mais mauvaise couleur resituer le triangle
                                    ' On a colour mismatch the tile takes the position of
                                    ' triangle35_2, the alternate tile that a right click shows.
                                    ' The whole handler then ends, so no exercise opens and the
                                    ' counter does not change.
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor on the left, this looks for a placed tile exactly 30 pixels to the right
        ' on the same row. That tile's left-edge ("g") code must be 3 or 4, and its number, read
        ' through chiffreg into chiffre3g, is paired with this tile's right number chiffre1d.
        If trg1 = 1 Then ' premire case traitée
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_1.Left + 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg ' chiffre3 gauche
                                        trd1 = 1 ' indique que triangle3 est positionné sur le bon carré
                                    Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                        ' The tile was disabled when it snapped, so sending it
                                        ' home also re-enables it so that it can be dragged again.
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile exactly 53 pixels below at the same Left. Its top-edge ("h")
        ' code must be 2 or 4, and its number goes into chiffre4h to pair with this tile's bottom
        ' number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1 ' indique que triangle3 est positionné sur le bon carré
                                    Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over odd-suffixed names (1, 3, 5). If this tile sits exactly on another
        ' placed tile it goes home and the handler ends. The name test is needed because
        ' triangle35_1 is disabled once snapped and would always match its own position. This runs
        ' even when no anchor was found.
        For h = 1 To 61 ' triangle4_1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                            If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                ' Enabled is set before and after the move, so the tile ends
                                ' re-enabled at its home position either way.
                                triangle35_1.Enabled = True ' réactiver 
                                triangle35_1.Top = triangle35_2.Top
                                triangle35_1.Left = triangle35_2.Left
                                triangle35_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One new calculseul window is created per successful drop and shown before its fields are
        ' filled. Row 1 pairs the anchor's number with this tile's matching edge, row 2 the side
        ' neighbour and row 3 the tile below.
        If trg1 = 1 Then ' triangle est sur le bon carré
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign and the operand order. A value outside 1 to 4 leaves row
            ' 1's operands and sign unset.
            If operation = 1 Then ' addition donc pas de critère
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                ' Subtraction puts the larger number first, so 7 and 4 give "7 - 4", while 2 and 4
                ' give "4 - 2". Equal values take the Else branch, where the order makes no
                ' difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then ' multiplication ==> tout est permis
                ' Randomize reseeds from the timer. Rnd returns a value in [0, 1), so 2 * Rnd() +
                ' 1 falls in [1, 3) and Int yields 1 or 2, each about half the time. For example,
                ' Rnd = 0.73 gives 2.46, so mul is 2 and chiffre1g is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                ' Division uses the same larger-first order as subtraction, so 3 and 4 give "4 :
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a right-hand neighbour matched. It follows the same
            ' per-operation ordering with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then ' addition donc pas de critère
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then ' multiplication ==> tout est permis
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If


            ' Row 3 is filled only when the tile below matched, pairing chiffre4h with this tile's
            ' bottom number chiffre1b under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then ' addition donc pas de critère
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then ' multiplication ==> tout est permis
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour show "/" and their result box is disabled, so the
            ' player answers only the pairs that exist.
            If trd1 = 0 Then ' aucun triangle droit n'a été positionné
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then ' aucun triangle hypothétique n'a été positionné
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When only row 1 exists, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". A value of 5, for instance, shows "5 x". The labels of rows marked
            ' "/" are left untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then ' le triangle droit est positionné 
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then ' le triangle hypothétique est positionné 
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when no anchor accepted this tile on its left: the tile is
        ' placed to the left of an anchor, touching that anchor's left edge.
        If trg1 = 0 Then ' triangle positionné à gauche d'une autre case
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b ' triangle2_4
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' le triangle n'a pas bougé
                                ' The "g" suffix asks for the anchor's left-edge code, which must
                                ' be 3 or 4. Its number is read through chiffreg into chiffre2g
                                ' and paired with this tile's right number chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the anchor's Left - 30 on the same Top, with 10
                                ' pixels of tolerance. Example: an anchor at Left 200 gives a
                                ' target of 170, so a drop at 163 (offset -7) is accepted and
                                ' snapped to 170.
                                If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left - 30) <= 10 And triangle35_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg ' chiffre2 gauche
                                        triangle35_1.Top = ctrl.Top
                                        triangle35_1.Left = ctrl.Left - 30
                                        triangle35_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch.
                                        gauche = 1

                                    Else ' bon répertoire mais mauvaise couleur resituer le triangle
                                        ' A colour mismatch returns the tile home and ends the
                                        ' handler, as in the first attempt.
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 pixels further left on the same row. Its
            ' right-edge ("d") code must be 1 or 4, and its number goes into chiffre3d to pair
            ' with this tile's left number chiffre1g.
            If trg2 = 1 Then ' premire case traitée
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred ' chiffre3 droite
                                            trd2 = 1 ' indique que triangle3 est positionné sur le bon carré
                                        Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile directly below is checked exactly as in the first attempt, filling
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1 ' indique que triangle3 est positionné sur le bon carré
                                        Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, now applied to the position chosen by the left-side snap.
            For h = 1 To 61 ' triangle4_1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True ' réactiver 
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4h with chiffre1b. Each row uses the same operation rules as the
            ' first attempt.
            If trg2 = 1 Then ' triangle est sur le bon carré
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then ' addition donc pas de critère
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then ' multiplication ==> tout est permis
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then ' addition donc pas de critère
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then ' multiplication ==> tout est permis
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then ' addition donc pas de critère
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then ' multiplication ==> tout est permis
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and their result boxes disabled, exactly as for the
                ' first attempt.
                If trd2 = 0 Then ' aucun triangle droit n'a été positionné
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then ' aucun triangle hypothétique n'a été positionné
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule: always on row 1, and on rows 2 and
                ' 3 only when those rows were filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then ' le triangle droit est positionné 
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then ' le triangle hypothétique est positionné 
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, run only when neither side placement found an anchor: the tile is placed
        ' directly above an anchor, its bottom touching the anchor's top edge.
        If trg1 = 0 And trg2 = 0 Then ' triangle positionné en haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b ' triangle2_4
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' le triangle n'a pas bougé
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Rearranged, this tests Top - (ctrl.Top - 53) within ±10 and the
                                ' same Left within ±10. Example: an anchor at Top 300 gives a
                                ' target of 247, so a drop at Top 252 (offset 5) is accepted and
                                ' snapped to 247.
                                If triangle35_1.Top - ctrl.Top + 53 <= 10 And triangle35_1.Top - ctrl.Top + 53 >= -10 And triangle35_1.Left - ctrl.Left <= 10 And triangle35_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's top-edge ("h") code must be 2 or 4. Its number
                                    ' goes through chiffreh into chiffre2h and is paired with this
                                    ' tile's bottom number chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh ' chiffre2 haut
                                        triangle35_1.Top = ctrl.Top - 53
                                        triangle35_1.Left = ctrl.Left
                                        triangle35_1.Enabled = False
                                        trg3 = 1

                                    Else ' bon répertoire mais mauvaise couleur resituer le triangle
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a left-hand neighbour exactly 30 pixels away on the new row. Its
            ' right-edge code must be 1 or 4, and its number fills chiffre3d for row 2.
            If trg3 = 1 Then ' premire case traitée
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred ' chiffre3 droite
                                            trd3 = 1 ' indique que triangle3 est positionné sur le bon carré
                                        Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed tile exactly 30 pixels to the right on the same row, accepting
            ' its left-edge code only if it is 3 or 4. Any other code sends the tile home.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_1.Left + 30 = ctrl3.Left And triangle35_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg ' chiffre3 gauche
                                            trd3 = 1 ' indique que triangle3 est positionné sur le bon carré
                                        Else ' bon triangle mais mauvais couleur : resituer triangle 1
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, applied to the position above the anchor.
            For h = 1 To 61 ' triangle4_1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' les 3 dernieres lettres du nom doivent etre en minuscule
                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True ' réactiver 
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's top number chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g, under the same operation rules.
            If trg3 = 1 Then ' triangle est sur le bon carré
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then ' addition donc pas de critère
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then ' multiplication ==> tout est permis
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then ' addition donc pas de critère
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then ' multiplication ==> tout est permis
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then ' addition donc pas de critère
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction ==> chiffre plus grand en 1 plus petit en 2
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then ' multiplication ==> tout est permis
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then ' division ==> plus grand chiffre en 1 
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are again shown as "/" with their result boxes disabled, and the
                ' total is disabled when only row 1 is present.
                If trd3 = 0 Then ' aucun triangle droit n'a été positionné
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then ' aucun triangle hypothétique n'a été positionné
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then ' le triangle droit est positionné 
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then ' le triangle hypothétique est positionné 
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter goes up once per release that found an anchor, however many rows the
        ' exercise shows. For example, 6 becomes 7, and the new value is written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then ' il y a eu au moins un calcul de réalisé
            compteurtriangle = compteurtriangle + 1 ' incrémente le compteur du nombre de tri de triangle
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was found in any direction, the tile returns to triangle35_2's position.
        ' It was never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then ' le triangle n'a rien fini 
            triangle35_1.Top = triangle35_2.Top
            triangle35_1.Left = triangle35_2.Left
        End If
    End Sub
End Class
