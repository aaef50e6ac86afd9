' Handles the release of one puzzle tile, triangle58_5, on the board held in Panel1. It tries to
' snap the tile next to a tile that is already laid, and it tries three positions in a fixed
' order: 30 px right of that tile, 30 px left of it, then 53 px above it. For each attempt it
' checks the colour codes of the laid tile and of any tiles touching the new spot, in the order
' anchor, side neighbour, tile below, then overlap. Any mismatch sends the tile back to
' triangle58_2's position and ends the handler. Laid tiles are recognised by Enabled = False, and
' couleur1/couleur and chiffre/chiffred/chiffreg/chiffreh are set just before and read just after
' each couleur_triangle or chiffrage call. An accepted drop opens a calculseul window with one row
' of operands and signs per matched edge, chosen by operation, and raises the counter shown in
' compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    'mettre en place les triangles dans le groupe adéquat

    Private Sub triangle58_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_5.MouseUpEvent

        ' A right click hides this tile and brings its sibling triangle58_6 to the front. The checks
        ' below do not run on triangle58_5.
        If e.button = 2 Then triangle58_5.Visible = False : triangle58_6.Visible = True : triangle58_6.BringToFront() : Exit Sub
        ' Only a left release clears _mouseDown. A release with any other button except the right
        ' one still runs all of the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' For attempt N (1 = right of an anchor, 2 = left of one, 3 = above one), trgN marks the
        ' main snap and trdN/trhN mark the extra neighbour matches found after it. All nine are
        ' cleared so that each release starts with nothing placed, whatever the previous drop left
        ' behind.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's own edges. chiffre1g 8 is paired with a tile
        ' on its left, chiffre1d 1 with a tile on its right, and chiffre1b 1 with a tile 53 px
        ' above or below it. Each one is always the partner of a neighbour's value in the
        ' calculseul rows built below.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 1

        '=================== positionner le triangle dans le premier rectangle 'gauche'
        For a = 1 To 61 'décider du mien a et b => triangle3_6
            ' Builds the names triangle1_2 up to triangle61_6, using even suffixes only (61 × 3 =
            ' 183 names). For each name it walks every control in Panel1 to find the one carrying
            ' that name, so only Panel1's children can ever act as anchors.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Enabled = False marks a tile that is already laid. The Top bound keeps
                        ' only tiles lying more than one tile height above socle1. For example,
                        ' with socle1.Top 500 and triangle1_1.Height 50, only tiles with Top below
                        ' 450 count, so tiles still waiting near socle1 are never used as anchors.
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            '--- trouver la couleur de base
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be set
                            ' first. Every couleur_triangle and chiffrage call below keeps the
                            ' same set-then-call order.
                            couleur_triangle()
                            ' Tolerance test: the release point must lie within 10 px, in both
                            ' axes, of the slot 30 px right of the anchor. Example: anchor at Left
                            ' 100, Top 200, tile released at Left 137, Top 195. Then 137 − 130 = 7
                            ' and 195 − 200 = −5, both within ±10, so the drop is caught.
                            If ((triangle58_5.Top - ctrl.Top <= 10) And (triangle58_5.Top - ctrl.Top >= -10)) And ((triangle58_5.Left - (ctrl.Left + 30) <= 10) And (triangle58_5.Left - (ctrl.Left + 30) >= -10)) Then
                                '=== positionner
                                If (couleur = 3 Or couleur = 4) Then
                                    '----- compter ce qui se trouve au bout du triangle
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read right after this call and copied into
                                    ' chiffre2d. The copy keeps it before a later chiffrage call
                                    ' can overwrite it; chiffre2d becomes the first operand of row
                                    ' 1.
                                    chiffrage()
                                    chiffre2d = chiffred ' on remplis la variable 2d la c'est bon

                                    ' The tile is moved to the exact slot (Top 200, Left 130 in
                                    ' the example above). This matters because the neighbour tests
                                    ' that follow compare positions with plain equality, not with
                                    ' a tolerance.
                                    triangle58_5.Top = ctrl.Top
                                    triangle58_5.Left = ctrl.Left + 30
                                    ' Disabling gives triangle58_5 the same "laid" mark that the
                                    ' scans look for on other tiles. Every rejection path after
                                    ' this point therefore has to set Enabled back to True.
                                    triangle58_5.Enabled = False

                                    '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                    trg1 = 1
                                Else
                                    ' A wrong colour on an anchor within range sends the tile back
                                    ' to triangle58_2's spot and leaves the handler. No window
                                    ' opens and the counter is not raised. Enabled has not been
                                    ' changed yet on this path, so it is not restored.
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If


                    End If
                Next
            Next

        Next

        ' Neighbour checks run only after a snap, because they depend on the exact coordinates
        ' triangle58_5 was just given.
        If trg1 = 1 Then

            '=================== positionner le triangle dans le deuxième rectangle 'gauche'
            For c = 1 To 61 'décider du mien a et b => triangle3_6
                ' The same 183-name scan, but here any laid tile counts. The socle1 bound used for
                ' the anchor is not applied.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls ' choisir le pour le parcourer parmi les controls de la form jeua3
                        If (ctrl2.Name = triangle2) Then
                            ' The right-hand neighbour must sit exactly 30 px further right at the
                            ' same Top. For example, with triangle58_5 snapped to Left 130, only a
                            ' tile at Left 160 qualifies. Its g-suffixed code is the side facing
                            ' triangle58_5.
                            If (ctrl2.Enabled = False) Then
                                '--- trouver la couleur de base
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' couleur now belongs to the neighbour, which is accepted only for
                                ' codes 2 or 4. This is a different pair from the 3 or 4 required
                                ' of the anchor.
                                couleur_triangle()
                                '--- vérifier que le triangle est superposé au rectangle
                                If (triangle58_5.Left + 30 = ctrl2.Left) And (triangle58_5.Top = ctrl2.Top) Then
                                    '=== positionner
                                    If (couleur = 2 Or couleur = 4) Then ' seulement pour certaines couleurs
                                        '--- trouver le chiffre qu'il indique
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2 and is
                                        ' paired with chiffre1d in the window.
                                        chiffre3g = chiffreg ' on remplis la variable 3g la c'est bon

                                        '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                        trd1 = 1
                                    Else
                                        ' A mismatched right neighbour undoes the snap. The tile
                                        ' goes back to triangle58_2's spot and is re-enabled so it
                                        ' can be dragged again, and the handler exits before any
                                        ' window is built.
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        triangle58_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' This test is separate from the previous block, so the tile below is checked whether or
        ' not a right-hand neighbour was found.
        If trg1 = 1 Then

            '=================== positionner le triangle dans le troisième rectangle 'gauche'
            For f = 1 To 61 'décider du mien a et b => triangle3_6
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            ' A tile counts as below only when its Top is exactly 53 px greater
                            ' and its Left is equal. For example, snapped Top 200 and Left 130
                            ' need a tile at Top 253, Left 130. The h-suffixed code is used for
                            ' it.
                            If (ctrl3.Enabled = False) Then
                                '--- trouver la couleur de base
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                '--- véfrifier que le triangle est superposé au rectangle
                                If (triangle58_5.Top + 53 = ctrl3.Top) And (triangle58_5.Left = ctrl3.Left) Then
                                    '=== positionner
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        '--- trouver le chiffre qu'il indique
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        ' Codes 1 through 4 are all accepted here, so only a
                                        ' couleur outside that range makes the tile below reject
                                        ' the drop.
                                        chiffrage()
                                        ' chiffre4h feeds row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh ' on remplis la variable 4h la c'est bon

                                        '=== c'est fait
                                        trh1 = 1
                                    Else
                                        ' Rejection from the vertical test, undone the same way as
                                        ' the side test: the position is restored and the tile is
                                        ' re-enabled.
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        triangle58_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        '=================== dévalider le triangle de départ du moment que l'on est plus dessus
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 cover the names the anchor scan skipped. A drop is rejected
            ' if triangle58_5 now sits exactly on another laid odd-suffixed tile. This pass runs
            ' even when attempt 1 did not snap, and in that case it tests the raw release
            ' position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' triangle58_5 carries suffix 5 itself and may now be disabled at this
                            ' very spot. Without the name exclusion it would match itself and undo
                            ' every accepted snap.
                            If (triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5") Then
                                ' The tile returns to triangle58_2's position, enabled, and the
                                ' handler exits before any window is built. Values already copied
                                ' into chiffre2d, chiffre3g or chiffre4h stay as they were.
                                triangle58_5.Enabled = True
                                triangle58_5.Top = triangle58_2.Top
                                triangle58_5.Left = triangle58_2.Left
                                triangle58_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next

        Next

        ' ======================== si position donne ===============================================================
        'Nous avons une solution
        'Voir le nombre dans un nouveau panneau, création nouvelle form avec tous les combinaisons déjà calculée.
        'Voir si c'est le signe positif, négatif ou x, on met en ordre croissant ou 
        If trg1 = 1 Then

            ' Each accepted drop opens a new calculseul window, and this handler never closes or
            ' reuses earlier ones. The window is shown first and its labels are filled afterwards
            ' in the same call.
            Dim nouveltriangle1 As New calculseul
            nouveltriangle1.Show()

            ' operation selects the sign for every row. A value outside 1 to 4 leaves the row 1
            ' fields as the window created them.
            If operation = 1 Then 'signe positif
                nouveltriangle1.chiffre1.Text = chiffre2d
                nouveltriangle1.chiffre2.Text = chiffre1g
                nouveltriangle1.signe1.Text = "+"
            ElseIf operation = 2 Then 'signe negatif
                ' For subtraction, whichever value compares greater is put first. For example,
                ' chiffre2d 3 and chiffre1g 8 give "8 - 3", so the expected answer is not
                ' negative.
                If chiffre2d > chiffre1g Then
                    nouveltriangle1.chiffre1.Text = chiffre2d
                    nouveltriangle1.chiffre2.Text = chiffre1g
                Else
                    nouveltriangle1.chiffre1.Text = chiffre1g
                    nouveltriangle1.chiffre2.Text = chiffre2d
                End If
                nouveltriangle1.signe1.Text = "-"
            ElseIf operation = 3 Then 'signe multiplikation
                ' Randomize reseeds the generator from the system timer. Rnd lies in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal odds. That choice
                ' decides which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouveltriangle1.chiffre1.Text = chiffre2d
                    nouveltriangle1.chiffre2.Text = chiffre1g
                Else
                    nouveltriangle1.chiffre1.Text = chiffre1g
                    nouveltriangle1.chiffre2.Text = chiffre2d
                End If
                nouveltriangle1.signe1.Text = "x"
            ElseIf operation = 4 Then 'signe division
                ' Division uses the same greater-first rule. For example, 2 and 8 are shown as "8
                ' : 2".
                If chiffre2d > chiffre1g Then
                    nouveltriangle1.chiffre1.Text = chiffre2d
                    nouveltriangle1.chiffre2.Text = chiffre1g
                Else
                    nouveltriangle1.chiffre1.Text = chiffre1g
                    nouveltriangle1.chiffre2.Text = chiffre2d
                End If
                nouveltriangle1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour matched. Its chiffre3g is paired
            ' with chiffre1d using the same per-sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then 'signe positif
                    nouveltriangle1.chiffre3.Text = chiffre3g
                    nouveltriangle1.chiffre4.Text = chiffre1d
                    nouveltriangle1.signe2.Text = "+"
                ElseIf operation = 2 Then 'signe negatif
                    ' Same greater-first ordering for subtraction in row 2.
                    If chiffre3g > chiffre1d Then
                        nouveltriangle1.chiffre3.Text = chiffre3g
                        nouveltriangle1.chiffre4.Text = chiffre1d
                    Else
                        nouveltriangle1.chiffre3.Text = chiffre1d
                        nouveltriangle1.chiffre4.Text = chiffre3g
                    End If
                    nouveltriangle1.signe2.Text = "-"
                ElseIf operation = 3 Then 'signe multiplikation
                    ' A fresh draw for each row, so row 1 and row 2 may be shown in different
                    ' orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveltriangle1.chiffre3.Text = chiffre3g
                        nouveltriangle1.chiffre4.Text = chiffre1d
                    Else
                        nouveltriangle1.chiffre3.Text = chiffre1d
                        nouveltriangle1.chiffre4.Text = chiffre3g
                    End If

                    nouveltriangle1.signe2.Text = "x"
                ElseIf operation = 4 Then 'signe division
                    If chiffre3g > chiffre1d Then
                        nouveltriangle1.chiffre3.Text = chiffre3g
                        nouveltriangle1.chiffre4.Text = chiffre1d
                    Else
                        nouveltriangle1.chiffre3.Text = chiffre1d
                        nouveltriangle1.chiffre4.Text = chiffre3g
                    End If
                    nouveltriangle1.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the value of the tile below (chiffre4h) with this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then 'signe positif
                    nouveltriangle1.chiffre5.Text = chiffre4h
                    nouveltriangle1.chiffre6.Text = chiffre1b
                    nouveltriangle1.signe3.Text = "+"
                ElseIf operation = 2 Then 'signe negatif
                    If chiffre4h > chiffre1b Then
                        nouveltriangle1.chiffre5.Text = chiffre4h
                        nouveltriangle1.chiffre6.Text = chiffre1b
                    Else
                        nouveltriangle1.chiffre5.Text = chiffre1b
                        nouveltriangle1.chiffre6.Text = chiffre4h
                    End If
                    nouveltriangle1.signe3.Text = "-"
                ElseIf operation = 3 Then 'signe multiplikation
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveltriangle1.chiffre5.Text = chiffre4h
                        nouveltriangle1.chiffre6.Text = chiffre1b
                    Else
                        nouveltriangle1.chiffre5.Text = chiffre1b
                        nouveltriangle1.chiffre6.Text = chiffre4h
                    End If

                    nouveltriangle1.signe3.Text = "x"
                ElseIf operation = 4 Then 'signe division
                    If chiffre4h > chiffre1b Then
                        nouveltriangle1.chiffre5.Text = chiffre4h
                        nouveltriangle1.chiffre6.Text = chiffre1b
                    Else
                        nouveltriangle1.chiffre5.Text = chiffre1b
                        nouveltriangle1.chiffre6.Text = chiffre4h
                    End If
                    nouveltriangle1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and its result box.
            ' Disabling that box leaves only matched rows open for an answer.
            If trd1 = 0 Then
                nouveltriangle1.chiffre3.Text = "/"
                nouveltriangle1.chiffre4.Text = "/"
                nouveltriangle1.resultat2.Text = "/"
                nouveltriangle1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveltriangle1.chiffre5.Text = "/"
                nouveltriangle1.chiffre6.Text = "/"
                nouveltriangle1.resultat3.Text = "/"
                nouveltriangle1.resultat3.Enabled = False
            End If
            ' With neither extra row matched, total is blanked and disabled too, leaving row 1 on
            ' its own.
            If trd1 = 0 And trh1 = 0 Then
                nouveltriangle1.total.Text = "/"
                nouveltriangle1.total.Enabled = False
            End If
            ' chiffremultiple and nombrechiffre are not set in this handler. When the flag is 1,
            ' each filled row's m labels show nombrechiffre followed by " x", so 3 gives "3 x".
            ' Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                nouveltriangle1.m1.Text = nombrechiffre & " x"
                nouveltriangle1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveltriangle1.m3.Text = nombrechiffre & " x"
                    nouveltriangle1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveltriangle1.m5.Text = nombrechiffre & " x"
                    nouveltriangle1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' ======================================================================================
        ' ================================================================================
        ' ============================================================================

        '=================== positionner le triangle dans le premier rectangle 'droit'
        If trg1 = 0 Then
            ' Attempt 2 runs only if attempt 1 did not snap. A tile within range of anchors on
            ' both sides is therefore always placed to the right of an anchor first.
            For a = 1 To 61 'décider du mien a et b => triangle3_6
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then ' pour ne pas tester toute la form
                                '--- trouver la couleur de base
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                ' The tolerance test mirrors attempt 1, but around ctrl.Left − 30.
                                ' For example, an anchor at Left 100 and a release at Left 75 give
                                ' 75 − 70 = 5, which is accepted. Only codes 2 or 4 let the tile
                                ' snap.
                                couleur_triangle()
                                '--- vérifier que le triangle est superposé au rectangle
                                If (triangle58_5.Top - ctrl.Top <= 10) And (triangle58_5.Top - ctrl.Top >= -10) And (triangle58_5.Left - (ctrl.Left - 30) <= 10) And (triangle58_5.Left - (ctrl.Left - 30) >= -10) Then
                                    '=== positionner
                                    If (couleur = 2 Or couleur = 4) Then
                                        '----- compter ce qui se trouve au bout du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' attempt's window.
                                        chiffre2g = chiffreg ' on remplis la variable 2g la c'est bon

                                        triangle58_5.Top = ctrl.Top
                                        ' The exact slot coordinates are written so the
                                        ' equality-based neighbour tests below can find tiles at
                                        ' ±30 and +53 px.
                                        triangle58_5.Left = ctrl.Left - 30
                                        triangle58_5.Enabled = False

                                        '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                        trg2 = 1
                                        gauche = 1 'pour le calcul
                                    Else
                                        ' An anchor of the wrong colour sends the tile back and
                                        ' exits. Enabled is still True on this path.
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next

            Next
            '=================== positionner le triangle dans le deuxième rectangle 'droit'

            If trg2 = 1 Then


                For c = 1 To 61 'décider du mien a et b => triangle3_6
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls ' choisir le pour le parcourer parmi les controls de la form jeua3
                            If (ctrl2.Name = triangle2) Then
                                ' The left-hand neighbour must sit exactly 30 px further left at
                                ' the same Top. For example, a snapped Left 70 needs a tile at
                                ' Left 40. Its d-suffixed code must be 3 or 4.
                                If (ctrl2.Enabled = False) Then
                                    '--- trouver la couleur de base
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    '--- vérifier que le triangle est superposé au rectangle
                                    If (triangle58_5.Left - 30 = ctrl2.Left) And (triangle58_5.Top = ctrl2.Top) Then
                                        '=== positionner
                                        If (couleur = 3 Or couleur = 4) Then ' seulement pour certaines couleurs
                                            '--- trouver le chiffre qu'il indique
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes row 2's first operand, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred ' on remplis la variable 3d la c'est bon 

                                            '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                            trd2 = 1
                                        Else
                                            ' A mismatched left neighbour undoes the snap,
                                            ' re-enables the tile and exits.
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            '=================== positionner le triangle dans le troisème rectangle 'droit'

            If trg2 = 1 Then
                ' The vertical check is identical to attempt 1's: a tile exactly 53 px below, any
                ' code from 1 to 4, written into chiffre4h and trh2.
                For f = 1 To 61 'décider du mien a et b => triangle3_6
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    '--- trouver la couleur de base
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    '--- véfrifier que le triangle est superposé au rectangle
                                    If (triangle58_5.Top + 53 = ctrl3.Top) And (triangle58_5.Left = ctrl3.Left) Then
                                        '=== positionner
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            '--- trouver le chiffre qu'il indique
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh ' on remplis la variable 4h la c'est bon

                                            '=== c'est fait
                                            trh2 = 1
                                        Else
                                            ' Rejection from the tile below, with the same undo.
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            '=================== dévalider le triangle de départ du moment que l'on est plus dessus
            For h = 1 To 61
                ' The overlap rejection is repeated here because the earlier pass ran before this
                ' attempt moved the tile. Only now can its snapped position be compared with other
                ' laid odd-suffixed tiles.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                ' The name exclusion again stops triangle58_5, now disabled at
                                ' this spot, from matching itself.
                                If (triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5") Then
                                    triangle58_5.Enabled = True
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    triangle58_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' ======================== si position donne ===============================================================
            'Nous avons une solution
            'Voir le nombre dans un nouveau panneau, création nouvelle form avec tous les combinaisons déjà calculée.
            'Voir si c'est le signe positif, négatif ou x, on met en ordre croissant ou 
            If trg2 = 1 Then

                ' This window for the left-of-anchor placement mirrors the first one with sides
                ' swapped. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
                ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
                Dim nouveltriangle2 As New calculseul
                nouveltriangle2.Show()

                If operation = 1 Then 'signe positif
                    nouveltriangle2.chiffre1.Text = chiffre2g
                    nouveltriangle2.chiffre2.Text = chiffre1d
                    nouveltriangle2.signe1.Text = "+"
                ElseIf operation = 2 Then 'signe negatif
                    ' Greater value first for subtraction. For example, chiffre2g 5 with chiffre1d
                    ' 1 gives "5 - 1".
                    If chiffre2g > chiffre1d Then
                        nouveltriangle2.chiffre1.Text = chiffre2g
                        nouveltriangle2.chiffre2.Text = chiffre1d
                    Else
                        nouveltriangle2.chiffre1.Text = chiffre1d
                        nouveltriangle2.chiffre2.Text = chiffre2g
                    End If
                    nouveltriangle2.signe1.Text = "-"
                ElseIf operation = 3 Then 'signe multiplikation
                    ' A random order of 1 or 2 for the two factors, drawn as in the first window.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveltriangle2.chiffre1.Text = chiffre2g
                        nouveltriangle2.chiffre2.Text = chiffre1d
                    Else
                        nouveltriangle2.chiffre1.Text = chiffre1d
                        nouveltriangle2.chiffre2.Text = chiffre2g
                    End If
                    nouveltriangle2.signe1.Text = "x"
                ElseIf operation = 4 Then 'signe division
                    If chiffre2g > chiffre1d Then
                        nouveltriangle2.chiffre1.Text = chiffre2g
                        nouveltriangle2.chiffre2.Text = chiffre1d
                    Else
                        nouveltriangle2.chiffre1.Text = chiffre1d
                        nouveltriangle2.chiffre2.Text = chiffre2g
                    End If
                    nouveltriangle2.signe1.Text = ":"
                End If

                ' Row 2 appears only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then 'signe positif
                        nouveltriangle2.chiffre3.Text = chiffre3d
                        nouveltriangle2.chiffre4.Text = chiffre1g
                        nouveltriangle2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'signe negatif
                        If chiffre3d > chiffre1g Then
                            nouveltriangle2.chiffre3.Text = chiffre3d
                            nouveltriangle2.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle2.chiffre3.Text = chiffre1g
                            nouveltriangle2.chiffre4.Text = chiffre3d
                        End If
                        nouveltriangle2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'signe multiplikation
                        ' Row 2 gets its own draw, independent of row 1's order.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveltriangle2.chiffre3.Text = chiffre3d
                            nouveltriangle2.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle2.chiffre3.Text = chiffre1g
                            nouveltriangle2.chiffre4.Text = chiffre3d
                        End If

                        nouveltriangle2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'signe division
                        If chiffre3d > chiffre1g Then
                            nouveltriangle2.chiffre3.Text = chiffre3d
                            nouveltriangle2.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle2.chiffre3.Text = chiffre1g
                            nouveltriangle2.chiffre4.Text = chiffre3d
                        End If
                        nouveltriangle2.signe2.Text = ":"
                    End If

                End If

                ' Row 3 appears only when the tile below matched in this attempt.
                If trh2 = 1 Then
                    If operation = 1 Then 'signe positif
                        nouveltriangle2.chiffre5.Text = chiffre4h
                        nouveltriangle2.chiffre6.Text = chiffre1b
                        nouveltriangle2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'signe negatif
                        If chiffre4h > chiffre1b Then
                            nouveltriangle2.chiffre5.Text = chiffre4h
                            nouveltriangle2.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle2.chiffre5.Text = chiffre1b
                            nouveltriangle2.chiffre6.Text = chiffre4h
                        End If
                        nouveltriangle2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'signe multiplikation
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveltriangle2.chiffre5.Text = chiffre4h
                            nouveltriangle2.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle2.chiffre5.Text = chiffre1b
                            nouveltriangle2.chiffre6.Text = chiffre4h
                        End If

                        nouveltriangle2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'signe division
                        If chiffre4h > chiffre1b Then
                            nouveltriangle2.chiffre5.Text = chiffre4h
                            nouveltriangle2.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle2.chiffre5.Text = chiffre1b
                            nouveltriangle2.chiffre6.Text = chiffre4h
                        End If
                        nouveltriangle2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows get "/" and a disabled result box, as in the first window.
                If trd2 = 0 Then
                    nouveltriangle2.chiffre3.Text = "/"
                    nouveltriangle2.chiffre4.Text = "/"
                    nouveltriangle2.resultat2.Text = "/"
                    nouveltriangle2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveltriangle2.chiffre5.Text = "/"
                    nouveltriangle2.chiffre6.Text = "/"
                    nouveltriangle2.resultat3.Text = "/"
                    nouveltriangle2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveltriangle2.total.Text = "/"
                    nouveltriangle2.total.Enabled = False
                End If
                ' The m labels are filled only for rows that hold operands, under the same
                ' chiffremultiple rule.
                If chiffremultiple = 1 Then
                    nouveltriangle2.m1.Text = nombrechiffre & " x"
                    nouveltriangle2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveltriangle2.m3.Text = nombrechiffre & " x"
                        nouveltriangle2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveltriangle2.m5.Text = nombrechiffre & " x"
                        nouveltriangle2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' ========================================================================
        ' ===========================================================================
        ' ======================================================================On ne fait rien 

        ' ============================================================= On dépose le triangle entre les deux groupes
        '=================== positionner le triangle dans le premier rectangle entre les deux
        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side snapped, and it places triangle58_5 53 px
            ' above an anchor. The tolerance test adds 53. For example, anchor Top 300 and release
            ' Top 240 give 240 − 300 + 53 = −7, which is within ±10. Left must also be within 10
            ' px of the anchor's Left.
            For a = 1 To 61 'décider du mien a et b => triangle3_6
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then ' pour ne pas tester toute la form
                                '--- trouver la couleur de base
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                '--- vérifier que le triangle est superposé au rectangle
                                If (triangle58_5.Top - ctrl.Top + 53 <= 10) And (triangle58_5.Top - ctrl.Top + 53 >= -10) And (triangle58_5.Left - ctrl.Left <= 10) And (triangle58_5.Left - ctrl.Left >= -10) Then
                                    '=== positionner
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        '----- compter ce qui se trouve au bout du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1 of this
                                        ' attempt's window.
                                        chiffre2h = chiffreh ' on remplis la variable 2h la c'est bon

                                        ' The tile snaps to Top = anchor Top − 53 (247 in the
                                        ' example above) at the anchor's Left.
                                        triangle58_5.Top = ctrl.Top - 53
                                        triangle58_5.Left = ctrl.Left
                                        triangle58_5.Enabled = False

                                        '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                        trg3 = 1
                                    Else
                                        ' Out-of-range colour: the tile goes back to triangle58_2
                                        ' and the handler exits with Enabled unchanged.
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next

            Next
            '=================== positionner le triangle dans le deuxième rectangle 'droit'

            If trg3 = 1 Then

                ' The left-hand neighbour of the raised tile must be exactly 30 px left at the
                ' same Top, with a d-suffixed code of 3 or 4.
                For c = 1 To 61 'décider du mien a et b => triangle3_6
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls ' choisir le pour le parcourer parmi les controls de la form jeua3
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    '--- trouver la couleur de base
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    '--- vérifier que le triangle est superposé au rectangle
                                    If (triangle58_5.Left - 30 = ctrl2.Left) And (triangle58_5.Top = ctrl2.Top) Then
                                        '=== positionner
                                        If (couleur = 3 Or couleur = 4) Then ' seulement pour certaines couleurs
                                            '--- trouver le chiffre qu'il indique
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the value row 2 of this window uses,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred ' on remplis la variable 3d la c'est bon

                                            '=== c'est fait on remplis le panneau (solution triangle gauche => droit)
                                            trd3 = 1
                                        Else
                                            ' A mismatched left neighbour undoes the raised snap,
                                            ' re-enables the tile and exits.
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            '=================== positionner le triangle dans le troisème rectangle 'droit'

            If trg3 = 1 Then
                ' Next, a right-hand neighbour exactly 30 px further right at the same Top is
                ' checked. Its g-suffixed code must be 2 or 4, or the drop is undone.
                For f = 1 To 61 'décider du mien a et b => triangle3_6
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    '--- trouver la couleur de base
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    '--- vérifier que le triangle est superposé au rectangle
                                    If (triangle58_5.Left + 30 = ctrl3.Left) And (triangle58_5.Top = ctrl3.Top) Then
                                        '=== positionner
                                        If (couleur = 2 Or couleur = 4) Then
                                            '--- trouver le chiffre qu'il indique
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            ' A match here stores chiffre3g and also sets trd3.
                                            chiffre3g = chiffreg ' on remplis la variable 3g la c'est bon

                                            '=== c'est fait
                                            trd3 = 1
                                        Else
                                            ' A mismatched right neighbour causes the same undo
                                            ' and exit.
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            '=================== dévalider le triangle de départ du moment que l'on est plus dessus
            For h = 1 To 61
                ' The overlap rejection runs again for the raised position, with triangle58_5
                ' excluded by name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5") Then
                                    triangle58_5.Enabled = True
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    triangle58_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' ======================== si position donne ===============================================================
            'Nous avons une solution
            'Voir le nombre dans un nouveau pannelet, créer nouvelle form avec tous les combinaisons déjà calculée.
            'Voir si c'est le signe positif, négatif ou x, on met en ordre croissant ou 
            If trg3 = 1 Then

                ' Window for the above-anchor placement. Row 1 pairs chiffre2h with chiffre1b, and
                ' row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
                Dim nouveltriangle3 As New calculseul
                nouveltriangle3.Show()

                If operation = 1 Then 'signe positif
                    nouveltriangle3.chiffre1.Text = chiffre2h
                    nouveltriangle3.chiffre2.Text = chiffre1b
                    nouveltriangle3.signe1.Text = "+"
                ElseIf operation = 2 Then 'signe negatif
                    ' Greater value first for subtraction. For example, chiffre2h 6 with chiffre1b
                    ' 1 gives "6 - 1".
                    If chiffre2h > chiffre1b Then
                        nouveltriangle3.chiffre1.Text = chiffre2h
                        nouveltriangle3.chiffre2.Text = chiffre1b
                    Else
                        nouveltriangle3.chiffre1.Text = chiffre1b
                        nouveltriangle3.chiffre2.Text = chiffre2h
                    End If
                    nouveltriangle3.signe1.Text = "-"
                ElseIf operation = 3 Then 'signe multiplication
                    ' A random order of the two factors, drawn as in the other windows.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveltriangle3.chiffre1.Text = chiffre2h
                        nouveltriangle3.chiffre2.Text = chiffre1b
                    Else
                        nouveltriangle3.chiffre1.Text = chiffre1b
                        nouveltriangle3.chiffre2.Text = chiffre2h
                    End If
                    nouveltriangle3.signe1.Text = "x"
                ElseIf operation = 4 Then 'signe division
                    If chiffre2h > chiffre1b Then
                        nouveltriangle3.chiffre1.Text = chiffre2h
                        nouveltriangle3.chiffre2.Text = chiffre1b
                    Else
                        nouveltriangle3.chiffre1.Text = chiffre1b
                        nouveltriangle3.chiffre2.Text = chiffre2h
                    End If

                    nouveltriangle3.signe1.Text = ":"
                End If

                ' Row 2 is filled from chiffre3d and chiffre1g under the same per-sign rules.
                If trd3 = 1 Then
                    If operation = 1 Then 'signe positif
                        nouveltriangle3.chiffre3.Text = chiffre3d
                        nouveltriangle3.chiffre4.Text = chiffre1g
                        nouveltriangle3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'signe negatif
                        If chiffre3d > chiffre1g Then
                            nouveltriangle3.chiffre3.Text = chiffre3d
                            nouveltriangle3.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle3.chiffre3.Text = chiffre1g
                            nouveltriangle3.chiffre4.Text = chiffre3d
                        End If
                        nouveltriangle3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'signe multiplikation
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveltriangle3.chiffre3.Text = chiffre3d
                            nouveltriangle3.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle3.chiffre3.Text = chiffre1g
                            nouveltriangle3.chiffre4.Text = chiffre3d
                        End If

                        nouveltriangle3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'signe division
                        If chiffre3d > chiffre1g Then
                            nouveltriangle3.chiffre3.Text = chiffre3d
                            nouveltriangle3.chiffre4.Text = chiffre1g
                        Else
                            nouveltriangle3.chiffre3.Text = chiffre1g
                            nouveltriangle3.chiffre4.Text = chiffre3d
                        End If
                        nouveltriangle3.signe2.Text = ":"
                    End If

                End If

                ' Row 3 is filled from chiffre4h and chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then 'signe positif
                        nouveltriangle3.chiffre5.Text = chiffre4h
                        nouveltriangle3.chiffre6.Text = chiffre1b
                        nouveltriangle3.signe3.Text = "+"
                    ElseIf operation = 2 Then 'signe negatif
                        If chiffre4h > chiffre1b Then
                            nouveltriangle3.chiffre5.Text = chiffre4h
                            nouveltriangle3.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle3.chiffre5.Text = chiffre1b
                            nouveltriangle3.chiffre6.Text = chiffre4h
                        End If
                        nouveltriangle3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'signe multiplikation
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveltriangle3.chiffre5.Text = chiffre4h
                            nouveltriangle3.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle3.chiffre5.Text = chiffre1b
                            nouveltriangle3.chiffre6.Text = chiffre4h
                        End If

                        nouveltriangle3.signe3.Text = "x"

                    ElseIf operation = 4 Then 'signe division
                        If chiffre4h > chiffre1b Then
                            nouveltriangle3.chiffre5.Text = chiffre4h
                            nouveltriangle3.chiffre6.Text = chiffre1b
                        Else
                            nouveltriangle3.chiffre5.Text = chiffre1b
                            nouveltriangle3.chiffre6.Text = chiffre4h
                        End If
                        nouveltriangle3.signe3.Text = ":"
                    End If
                End If

                ' Rows whose flag is 0 are shown as "/" with their result box disabled.
                If trd3 = 0 Then
                    nouveltriangle3.chiffre3.Text = "/"
                    nouveltriangle3.chiffre4.Text = "/"
                    nouveltriangle3.resultat2.Text = "/"
                    nouveltriangle3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveltriangle3.chiffre5.Text = "/"
                    nouveltriangle3.chiffre6.Text = "/"
                    nouveltriangle3.resultat3.Text = "/"
                    nouveltriangle3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveltriangle3.total.Text = "/"
                    nouveltriangle3.total.Enabled = False
                End If
                ' The m labels follow the same chiffremultiple rule as the other two windows.
                If chiffremultiple = 1 Then
                    nouveltriangle3.m1.Text = nombrechiffre & " x"
                    nouveltriangle3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveltriangle3.m3.Text = nombrechiffre & " x"
                        nouveltriangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveltriangle3.m5.Text = nombrechiffre & " x"
                        nouveltriangle3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        '======= le triangle est positionné =========================================================================
        '=================================================== calcul

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every rejection exits before this point, and each attempt requires the earlier
            ' attempts' flags to be 0. So at most one of trg1, trg2 and trg3 is set, and the
            ' counter rises by exactly one per accepted drop before being shown in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
        'si le triangle n'est pas posé dans une rectangls alore on ajoute pas
        'revenir sur ma décision
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            ' No anchor was within range in any attempt, so the tile goes back to triangle58_2's
            ' position. No snap happened, so Enabled was never cleared and needs no reset.
            triangle58_5.Top = triangle58_2.Top
            triangle58_5.Left = triangle58_2.Left
        End If
    End Sub

End Class
