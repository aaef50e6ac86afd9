' Handles the release of the triangle1_5 puzzle piece on form jeua2. A right click swaps the piece
' for triangle1_6. Otherwise the piece is checked against fixed pieces on Panel1: it is either
' snapped next to one of them or sent back to triangle1_2's position. Anchors are searched in a
' fixed order: a piece to its left, then one to its right, then one below it. After a snap,
' exact-position checks look for further neighbours whose side numbers get paired with this
' piece's own. The handler relies on shared form state filled by couleur_triangle and chiffrage,
' which read the key placed in couleur1 or chiffre and return results in couleur and chiffreg,
' chiffred or chiffreh. A successful placement opens a calculseul window listing the operations to
' solve and raises the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

''' <summary>
''' Runs on every button release over triangle1_5. The three placement attempts run in priority
''' order: each later attempt is reached only when the earlier ones found no anchor (trg1, then also
''' trg2, still zero). Every rejection path returns early, so the counter at the end is reached only
''' after all neighbour and overlap checks have passed.
''' </summary>
Private Sub triangle1_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_5.MouseUpEvent
     
        ' Right button swaps this piece for triangle1_6. The handler leaves here, so the placement
        ' logic below does not run for triangle1_5.
        If e.button = 2 Then
            ' The swap hides this piece and shows its partner. BringToFront keeps triangle1_6
            ' above any overlapping controls on the panel.
            triangle1_5.Visible = False
            triangle1_6.Visible = True
            triangle1_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then  ' click gauche de la souris
            ' Clears the shared _mouseDown flag only on a left release. Other buttons apart from
            ' the right one fall through to the placement logic with the flag unchanged.
            _mouseDown = False
        End If
        ' All nine neighbour flags are reset on each release because they are shared fields and
        ' would otherwise keep values from an earlier drop. The trg flags choose the branch and
        ' the calculation window, and the trd and trh flags choose which rows of that window are
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three side numbers of this piece: left 6, right 3, bottom 5. They are the
        ' fixed operands paired with numbers read from touching pieces. For example, an anchor's
        ' right side meets this piece's left side, so chiffre2d is paired with chiffre1g.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 5
        '  triangle à aligner avec triangle1_5
        For a = 1 To 61  '   pour lire ligne par ligne et détecter le triangle vide
            ' Step 2 starting at 2 gives columns 2, 4 and 6 only, so the anchor scan looks at
            ' even-numbered pieces. triangle1_5 itself, in column 5, can never be its own anchor.
            ' With 61 rows this builds 183 names, and each one is compared against every control
            ' on Panel1.
            For b = 2 To 6 Step 2  'pour lire chaque colonne de la ligne
                ' Names are built as text, e.g. a = 12 and b = 4 give "triangle12_4". Names with
                ' no matching control on the panel simply never match.
                triangle = "triangle" & a & "_" & b   '  nom du triangle potentiellement??? vide
                For Each ctrl In Panel1.Controls  ' parcourir tous les contrôles du formulaire
                    If ctrl.Name = triangle Then   'si le contrôle correspond à triangle
                        ' A disabled piece is treated as fixed on the board. The Top test keeps
                        ' only pieces whose top edge is more than one triangle1_1 height above
                        ' socle1's top, so pieces lying at or below that line are never used as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  ' si triangle2 n'est plus enabled
                            ' Mid from character 9 skips the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle12_4" becomes "coul12_4d". The trailing
                            ' letter chooses the side being asked about: d for droite, g for
                            ' gauche, h for haut.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads the key in couleur1 and leaves a code in
                            ' couleur. The tests below accept a side only when the code names that
                            ' side (1 gauche, 2 droite, 3 haut) or is 4 for the whole piece.
                            couleur_triangle()
                            '  code de O à 4
                            If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left + 30) <= 10 And triangle1_5.Left - (ctrl.Left + 30) >= -10 Then   ' permet de détecter des rapprochements, pas d'aimantation
                                ' Being near an anchor whose right side does not qualify rejects
                                ' the whole drop at once, even if an anchor later in the scan
                                ' might have fitted.
                                If couleur = 2 Or couleur = 4 Then  'si couleur = droite ou entier
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()  '  appel chiffrage
                                    ' The anchor's right-side number, obtained by chiffrage from
                                    ' the key in chiffre, becomes the first operand of row 1 in
                                    ' the calculation window.
                                    chiffre2d = chiffred
                                    ' The snap gives the piece exactly the anchor's Top and a Left
                                    ' 30 px further right, so the exact-equality neighbour tests
                                    ' below work on whole pixel positions. The scan goes on after
                                    ' a snap, now measuring from the snapped spot.
                                    triangle1_5.Top = ctrl.Top   ' alignement grâce au top 
                                    triangle1_5.Left = ctrl.Left + 30 ' alignement grâce au left, ici moitié du triangle
                                    ' Disabling the piece marks it as fixed, which is the same
                                    ' state the scans in this handler look for in other pieces.
                                    triangle1_5.Enabled = False  ' blocage du contrôle
                                    trg1 = 1  ' un triangle à chiffrer à gauche
                                Else
                                    ' In a rejected drop the piece returns to triangle1_2's
                                    ' position, which every rejection path in this handler uses as
                                    ' the piece's return spot.
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '  triangle2 à aligner avec triangle1_5
        If trg1 = 1 Then
            ' This second pass runs only after a snap. It looks for a fixed even-numbered piece
            ' exactly 30 px to the right (Left + 30, same Top), whose left side meets this piece's
            ' right side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled pieces count as neighbours. Unlike the anchor scan,
                            ' the neighbour passes apply no socle1 height filter.
                            If ctrl2.Enabled = False Then  ' position possible à gauche mais déjà remplie et disabled
                                ' The key ends in g because the left side of the neighbour is the
                                ' side facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is required here, unlike the 10 px anchor test,
                                ' because this piece now sits on a snapped position.
                                If triangle1_5.Left + 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                    ' If an adjacent neighbour's left side does not qualify, the
                                    ' snap is undone. The position is reset and the piece is
                                    ' re-enabled so it can be dragged again, and no window is
                                    ' shown.
                                    If couleur = 1 Or couleur = 4 Then  'couleur gauche ou entier
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's right number
                                        ' chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This third pass looks for a fixed even-numbered piece 53 px lower with the same Left.
        ' Its haut side pairs with this piece's bottom number chiffre1b in row 3. Example: with
        ' this piece at Top 200, the neighbour must be at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The 53 px offset is the same vertical distance the third branch
                                ' uses when it snaps a piece above its anchor.
                                If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then  'couleur haut ou entier
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the row-3 operand, and all three branches
                                        ' use it in the same way.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '  triangle3 à aligner avec triangle1_5
        For h = 1 To 61
            ' This overlap check covers odd columns 1, 3 and 5. If another fixed odd-numbered
            ' piece sits at exactly this piece's position, the drop is undone. It runs whether or
            ' not an anchor was found, and before the calculation window is built.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then  '  triangle3 est présent et fixé
                            ' The name test is needed because triangle1_5 is itself in column 5 of
                            ' row 1. After a snap it is disabled and sits at its own position, so
                            ' it would otherwise reject itself.
                            If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                ' Enabled is restored so the piece can be picked up again after
                                ' being sent back.
                                triangle1_5.Enabled = True
                                triangle1_5.Top = triangle1_2.Top
                                triangle1_5.Left = triangle1_2.Left
                                triangle1_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then  '   s'il y a un triangle à chiffrer à gauche
            ' A new window is created and shown for each successful drop; nothing here closes
            ' earlier ones. Each row holds one pair of touching side numbers and a sign chosen by
            ' the shared operation code.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' Operation 1 is addition, with the neighbour's number shown first.
            If operation = 1 Then  ' pour toutes les opérations à gauche
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the written difference is not
                ' negative. Example: chiffre2d = 4 and chiffre1g = 6 fail this test, so the row
                ' reads 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator on each use. Rnd lies in [0, 1), so 2 * Rnd + 1
                ' lies in [1, 3) and Int gives 1 or 2, which shuffles the order of the two
                ' factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, as the dividend, using the same
                ' comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It uses the same
            ' four-operation pattern with chiffre3g against chiffre1d.
            If trd1 = 1 Then   'si trd1 est activé
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's haut number chiffre4h with this piece's bottom
            ' number chiffre1b.
            If trh1 = 1 Then  '  si trh1 est activé
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour is shown as slashes, and its result box is disabled so
            ' nothing can be typed there.
            If trd1 = 0 Then  '  si trd1 n'est pas activé
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With only row 1 present there is nothing to add up, so the total box is also blanked
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x" in
            ' front of it; nombrechiffre 10 gives "10 x". Labels of empty rows stay as they are.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second branch is reached only when no anchor was found on the left. The same scan
        ' now looks for an anchor to the right of the drop spot.
        If trg1 = 0 Then
            For a = 1 To 61  '   pour lire ligne par ligne et détecter le triangle vide
                For b = 2 To 6 Step 2  'pour lire chaque colonne de la ligne
                    triangle = "triangle" & a & "_" & b   '  nom du triangle potentiellement??? vide
                    For Each ctrl In Panel1.Controls  ' parcourir tous les contrôles du formulaire
                        If ctrl.Name = triangle Then   'si le contrôle correspond à triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  ' si triangle2 n'est plus enabled
                                ' Here the anchor's left side (key ending in g) is the one that
                                ' touches this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()  '  code de O à 4
                                ' The target spot is the anchor's Left - 30 with the same Top,
                                ' again within 10 px either way. Example: an anchor at Left 100
                                ' and a drop at Left 75 give 75 - 70 = 5, which is accepted.
                                If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left - 30) <= 10 And triangle1_5.Left - (ctrl.Left - 30) >= -10 Then   ' permet de détecter des rapprochements, pas d'aimantation
                                    If couleur = 1 Or couleur = 4 Then  'si couleur = gauche ou entier
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()  '  appel chiffrage
                                        ' chiffre2g is paired with this piece's right number
                                        ' chiffre1d in row 1 of the window.
                                        chiffre2g = chiffreg
                                        triangle1_5.Top = ctrl.Top   ' alignement grâce au top 
                                        ' The piece snaps 30 px left of the anchor and is then
                                        ' disabled, as in the first branch.
                                        triangle1_5.Left = ctrl.Left - 30 ' alignement grâce au left, ici moitié du triangle
                                        triangle1_5.Enabled = False  ' blocage du contrôle
                                        trg2 = 1  ' un triangle à chiffrer à gauche
                                        ' gauche is set only in this branch, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the other side neighbour is sought 30 px to the left,
            ' and its right side (d) must qualify.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then  ' position possible à gauche mais déjà remplie et disabled
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' An exact match is needed: the neighbour's Left must equal
                                    ' this piece's Left - 30.
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'couleur droite ou entier
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with this piece's left number
                                            ' chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same lower-neighbour test as in the first branch; a match reuses
            ' chiffre4h and sets trh2 for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then  'couleur haut ou entier
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '  triangle3 à aligner avec triangle1_5
            For h = 1 To 61
                ' This is the same overlap check as in the first branch, run after this branch's
                ' snap.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then  '  triangle3 est présent et fixé
                                ' triangle1_5 itself is skipped because it is now fixed at this
                                ' very spot.
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for the right-anchor case pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then  '   s'il y a un triangle à chiffrer à gauche
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then  ' pour toutes les opérations à gauche
                    ' For addition the anchor's left number comes first, then this piece's right
                    ' number chiffre1d.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger number first, as in the first branch.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 exists only when trd2 was set by the left-hand neighbour.
                If trd2 = 1 Then   'si trd2 est activé
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same lower-neighbour pair and sign rules as in the first branch.
                If trh2 = 1 Then  '  si trh2 est activé
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked with slashes and their result boxes disabled, and the
                ' total is blanked when both are empty.
                If trd2 = 0 Then  '  si trd2 n'est pas activé
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The repeated-addition prefix follows the same rule as in the first branch.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' ici on s'occupe s'il y a un triangle en bas à gauche

        If trg1 = 0 And trg2 = 0 Then
            ' The third branch runs only when neither side anchor was found. The anchor is sought
            ' below the drop spot, and its haut side (key ending in h) must qualify.
            For a = 1 To 61  '   pour lire ligne par ligne et détecter le triangle vide
                For b = 2 To 6 Step 2  'pour lire chaque colonne de la ligne
                    triangle = "triangle" & a & "_" & b   '  nom du triangle potentiellement??? vide
                    For Each ctrl In Panel1.Controls  ' parcourir tous les contrôles du formulaire
                        If ctrl.Name = triangle Then   'si le contrôle correspond à triangle
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  ' si triangle2 n'est plus enabled
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                '  code de O à 4
                                If triangle1_5.Top - ctrl.Top + 53 <= 10 And triangle1_5.Top - ctrl.Top + 53 >= -10 And triangle1_5.Left - (ctrl.Left) <= 10 And triangle1_5.Left - ctrl.Left >= -10 Then   ' permet de détecter des rapprochements, pas d'aimantation
                                    ' The near test above accepts the drop when Top - anchor Top +
                                    ' 53 and Left - anchor Left both lie within 10 px either way.
                                    ' Example: an anchor at Top 300, Left 100 and a drop at Top
                                    ' 250, Left 95 give 3 and -5, so the piece snaps to Top 247,
                                    ' Left 100, 53 px above the anchor.
                                    If couleur = 3 Or couleur = 4 Then  'si couleur = haut ou entier
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()  '  appel chiffrage
                                        ' chiffre2h is paired with this piece's bottom number
                                        ' chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle1_5.Top = ctrl.Top - 53  ' alignement grâce au top 
                                        triangle1_5.Left = ctrl.Left ' alignement grâce au left
                                        ' The piece is disabled after snapping so the overlap
                                        ' check below sees it as fixed at its new spot.
                                        triangle1_5.Enabled = False  ' blocage du contrôle
                                        trg3 = 1  ' un triangle à chiffrer
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '  triangle2 à aligner avec triangle1_5
            If trg3 = 1 Then
                ' This looks for a side neighbour on the left, 30 px away at the same Top, whose
                ' right side must qualify. A match sets chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then  ' position possible à gauche mais déjà remplie et disabled
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'couleur droite ou entier
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a side neighbour on the right, 30 px away. A match also sets trd3, so
            ' either side neighbour can flag row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must sit exactly 30 px to the right at
                                    ' the same Top and offer its gauche side.
                                    If triangle1_5.Left + 30 = ctrl3.Left And triangle1_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then  'couleur gauche ou entier
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '  triangle3 à aligner avec triangle1_5
            For h = 1 To 61
                ' The overlap check for the stacked placement follows the same rule as in the
                ' other branches.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then  '  triangle3 est présent et fixé
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for the stacked case uses chiffre2h with chiffre1b in row 1, and
            ' chiffre3d with chiffre1g in row 2.
            If trg3 = 1 Then  '   s'il y a un triangle à chiffrer
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then  ' pour toutes les opérations
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then   'si trd3 est activé
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then  '  si trh3 est activé
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows are blanked and disabled in the same way as in the other two
                ' windows.
                If trd3 = 0 Then  '  si trd3 n'est pas activé
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The repeated-addition prefix follows the same rule as in the other windows.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'calcul de triangle1_5

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no branch found an anchor, the piece goes back to triangle1_2's position. Its
            ' Enabled state is left as it was, since only a snap disables it.
            triangle1_5.Top = triangle1_2.Top
            triangle1_5.Left = triangle1_2.Left
        End If
        '*-* Compte 1 de plus pour tout triangle automatiquement chiffré *-*
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' One placed piece is counted for each successful snap, and the running total is
            ' written to the compteur control.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        '*-* Fin du compte *-*
    End Sub

End Class
