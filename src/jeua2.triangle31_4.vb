' Decides where the puzzle piece triangle31_4 lands when a mouse button is released over it, and
' what arithmetic exercise that placement produces. The handler tries three anchor positions in
' order: right of, left of, then below a placed odd-suffixed triangle in Panel1. For each it
' checks the colour code of every touching edge and rejects any drop that lands exactly on a
' placed even-suffixed piece. Edge colours and edge numbers pass through shared fields: couleur1
' is set before couleur_triangle and couleur is read after it, and chiffre is set before chiffrage
' and chiffred, chiffreg or chiffreb is read after it. A rejected or unanchored drop sends the
' piece back to triangle31_1's position. An accepted one opens a calculseul window with up to
' three operations and increments the on-screen counter.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The flags record which contacts were found, one set per anchor attempt. trg1, trg2 and trg3
    ''' mark a successful anchor in attempts one, two and three. trdN marks the second touching
    ''' neighbour and trhN the third. Attempt two runs only when trg1 is 0, and attempt three only
    ''' when trg1 and trg2 are both 0, so one release opens at most one calculseul window.
    ''' </summary>
    Private Sub triangle31_4_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_4.MouseUpEvent
        ' A right button release swaps this piece on screen for triangle31_5. The handler leaves
        ' here, so the placement search below does not run for triangle31_4 after a right release.
        If eventArgs.button = 2 Then
            triangle31_4.Visible = False
            triangle31_5.Visible = True
            ' BringToFront raises triangle31_5 in the z-order so the swapped-in piece is drawn
            ' above any overlapping controls in Panel1.
            triangle31_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button that is not the right one still
        ' runs the placement search below but leaves _mouseDown as it was.
        If eventArgs.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are zeroed on every release because the code below reads them to choose
        ' which rows of the window to fill and whether to count the drop. Values left over from an
        ' earlier release would otherwise open the wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values, reassigned on each release. In the windows
        ' below, chiffre1g is always paired with a neighbour's "d" value, chiffre1d with a
        ' neighbour's "g" value, and chiffre1h with a neighbour's "b" value.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8
        ' First attempt: anchor triangle31_4 30 pixels to the right of a placed triangle.
        ' Candidates are triangle1_1 to triangle61_5 with suffix 1, 3 or 5, which gives 183 names,
        ' and each candidate's "d" edge is the one that must match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each name is resolved by scanning every control in Panel1. A name with no
                ' matching control simply produces no match.
                triangle = "triangle" & a & "_" & b
                'ici on cherche le triangle supérieur maquant sur triangle_4

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, because a piece is
                        ' disabled when it snaps. The drop is also considered only if the piece is
                        ' higher than one triangle1_1 height above socle1. For example, with
                        ' socle1.Top 500 and a height of 50, Top must be below 450.
                        If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle" and keeps
                            ' the "a_b" suffix, so "triangle7_5" gives "coul7_5d". The length of
                            ' 12 is longer than any suffix produced here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour lookup runs for every placed candidate, before the
                            ' proximity test, so couleur always refers to the candidate currently
                            ' being examined.
                            Call couleur_triangle()
                            '                    La Case coul.. est elle coloriée en vert ou en rouge?
                            If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left + 30) <= 10 And triangle31_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The drop is accepted within 10 pixels of the spot 30 pixels
                                ' right of the candidate, and only if that candidate's "d" edge
                                ' has colour code 3 or 4. Example: candidate at Top 100, Left 200
                                ' and piece released at Top 105, Left 236. Then 105-100 = 5 and
                                ' 236-230 = 6, both within tolerance, so the piece snaps to Top
                                ' 100, Left 230.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same "coul…d" name is handed to chiffrage, whose result
                                    ' in chiffred becomes the neighbour's operand for row 1 of the
                                    ' window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact position matters because every later
                                    ' neighbour and overlap test compares coordinates with strict
                                    ' equality.
                                    triangle31_4.Top = ctrl.Top
                                    triangle31_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for the searches of
                                    ' other pieces. The loops keep running after a match, so a
                                    ' later candidate that is also within range would redo the
                                    ' snap and overwrite chiffre2d.
                                    triangle31_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' An anchor within range but with the wrong colour sends the
                                    ' piece back to triangle31_1's spot and ends the handler. No
                                    ' window is opened and the counter is unchanged.
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl

                'ici on cherche le triangle gauche masquant sur triangle_4
            Next b
        Next a
        'ici triangle31_4 est masqué sur trd1
        If trg1 = 1 Then

            ' The second neighbour must sit exactly 30 pixels to the right at the same Top. Its
            ' "g" edge is the one examined, because that edge faces the piece.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The colour name is built with the "g" suffix because the piece
                                ' touches this neighbour's left edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle31_4.Left + 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                    ' Colour codes 2 and 4 are accepted for a "g" edge. Code 4 is
                                    ' accepted on every edge type in this handler, while 1, 2 and
                                    ' 3 are tied to "b", "g" and "d" respectively.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is the right neighbour's value, later paired
                                        ' with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On rejection the piece is re-enabled as well as moved
                                        ' back, because the snap above had disabled it. This keeps
                                        ' it free to be dragged again.
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
            'ici on cherche le triangle droit masquant sur triangle_4
        End If
        If trg1 = 1 Then

            ' The third neighbour is a placed odd-suffixed triangle 53 pixels above the piece at
            ' the same Left, examined on its "b" edge. Colour code 1 or 4 is required.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: if the piece snapped to Top 100, Left 230, only a
                                ' placed triangle at Top 47, Left 230 qualifies.
                                If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
            'ici on cherche le triangle inférieur masquant sur triangle_4
        End If
        ' Overlap test on the even-suffixed pieces (suffixes 2, 4 and 6). It runs whether or not
        ' an anchor was found, and any placed piece at exactly the same Top and Left sends
        ' triangle31_4 back and ends the handler.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' triangle31_4 itself has an even suffix and is disabled after
                            ' snapping, so the name comparison is what stops it from matching its
                            ' own position.
                            If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                triangle31_4.Enabled = True
                                triangle31_4.Top = triangle31_1.Top
                                triangle31_4.Left = triangle31_1.Left
                                triangle31_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i

        Next h
        'ici on cherche si le triangle bougé est identique à un autre sur le jeu on separe les triangle en quatres categories selon les retenues.

        '***********************calcul_poser_(trg_1)********************************
        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted drop. Show is modeless, so the
            ' handler keeps filling its fields after the window appears.
            Dim fen As New calculseul

            fen.Show()

            ' Row 1 pairs the left neighbour's "d" value with the piece's own "g" value. operation
            ' chooses the sign and the operand order, and values other than 1 to 4 leave the row's
            ' fields unset.
            If operation = 1 Then
                fen.chiffre1.Text = chiffre2d
                fen.chiffre2.Text = chiffre1g
                fen.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first, and a tie puts the piece's own
                    ' value first. Example: chiffre2d 3 and chiffre1g 2 give "3 - 2", while
                    ' chiffre2d 1 gives "2 - 1".
                    If chiffre2d > chiffre1g Then
                        fen.chiffre1.Text = chiffre2d
                        fen.chiffre2.Text = chiffre1g
                    Else
                        fen.chiffre1.Text = chiffre1g
                        fen.chiffre2.Text = chiffre2d
                    End If
                    fen.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so Int(2*Rnd()+1) is 1 or 2 with equal
                        ' chance. Randomize reseeds from the system timer before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fen.chiffre1.Text = chiffre2d
                            fen.chiffre2.Text = chiffre1g
                        Else
                            fen.chiffre1.Text = chiffre1g
                            fen.chiffre2.Text = chiffre2d
                        End If
                        fen.signe1.Text = "x"
                    Else
                        ' Division orders its operands the same way as subtraction, larger first.
                        If operation = 4 Then

                            If chiffre2d > chiffre1g Then
                                fen.chiffre1.Text = chiffre2d
                                fen.chiffre2.Text = chiffre1g
                            Else
                                fen.chiffre1.Text = chiffre1g
                                fen.chiffre2.Text = chiffre2d
                            End If
                            fen.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right neighbour was found. It pairs that neighbour's
            ' "g" value with the piece's "d" value.
            If trd1 = 1 Then
                If operation = 1 Then
                    fen.chiffre3.Text = chiffre3g
                    fen.chiffre4.Text = chiffre1d
                    fen.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            fen.chiffre3.Text = chiffre3g
                            fen.chiffre4.Text = chiffre1d
                        Else
                            fen.chiffre3.Text = chiffre1d
                            fen.chiffre4.Text = chiffre3g
                        End If
                        fen.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                fen.chiffre3.Text = chiffre3g
                                fen.chiffre4.Text = chiffre1d
                            Else
                                fen.chiffre3.Text = chiffre1d
                                fen.chiffre4.Text = chiffre3g
                            End If

                            fen.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    fen.chiffre3.Text = chiffre3g
                                    fen.chiffre4.Text = chiffre1d
                                Else
                                    fen.chiffre3.Text = chiffre1d
                                    fen.chiffre4.Text = chiffre3g
                                End If
                                fen.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 is filled only when the upper neighbour was found. It pairs that neighbour's
            ' "b" value with the piece's "h" value.
            If trh1 = 1 Then
                If operation = 1 Then
                    fen.chiffre5.Text = chiffre4b
                    fen.chiffre6.Text = chiffre1h
                    fen.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fen.chiffre5.Text = chiffre4b
                            fen.chiffre6.Text = chiffre1h
                        Else
                            fen.chiffre5.Text = chiffre1h
                            fen.chiffre6.Text = chiffre4b
                        End If
                        fen.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                fen.chiffre5.Text = chiffre4b
                                fen.chiffre6.Text = chiffre1h
                            Else
                                fen.chiffre5.Text = chiffre1h
                                fen.chiffre6.Text = chiffre4b
                            End If
                            fen.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    fen.chiffre5.Text = chiffre4b
                                    fen.chiffre6.Text = chiffre1h
                                Else
                                    fen.chiffre5.Text = chiffre1h
                                    fen.chiffre6.Text = chiffre4b
                                End If
                                fen.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour leaves its row meaningless, so its operands and result show "/"
            ' and the result input is disabled.
            If trd1 = 0 Then
                fen.chiffre3.Text = "/"
                fen.chiffre4.Text = "/"
                fen.resultat2.Text = "/"
                fen.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fen.chiffre5.Text = "/"
                fen.chiffre6.Text = "/"
                fen.resultat3.Text = "/"
                fen.resultat3.Enabled = False
            End If
            ' The total is disabled only when row 1 is the sole operation, because there is then
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                fen.total.Text = "/"
                fen.total.Enabled = False
            End If
            ' With chiffremultiple set to 1, the m labels prefix each operand with nombrechiffre
            ' and " x". m1 and m2 are always set, and the others only for rows that exist.
            If chiffremultiple = 1 Then

                fen.m1.Text = nombrechiffre & " x"
                fen.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fen.m3.Text = nombrechiffre & " x"
                    fen.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fen.m5.Text = nombrechiffre & " x"
                    fen.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '***********************fin_calcul_poser_trg1***********************
        '**********************calcul_poser_(trg2)**********************
        If trg1 = 0 Then
            ' Second attempt, reached only when no right-side anchor was found: anchor the piece
            ' 30 pixels to the left of a placed odd-suffixed triangle, matching that triangle's
            ' "g" edge with colour code 2 or 4. Example: candidate at Left 200 and release at Left
            ' 165 gives 165-170 = -5, so the piece snaps to Left 170.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left - 30) <= 10 And triangle31_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_4.Top = ctrl.Top
                                        triangle31_4.Left = ctrl.Left - 30
                                        triangle31_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side anchor and is
                                        ' never cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour here is a placed triangle exactly 30 pixels to the left at the
            ' same Top. Its "d" edge faces the piece and needs colour code 3 or 4.
            If trg2 = 1 Then
                '***************** fin du triangle gauche masquant sur triangle_4 et par la suite poser mais non chiffrer ********************
                'ici triangle31_4 est masqué sur trd1
                '*********************  chiffrage_triangle_droit_masquant sur triangle_4 **********************
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
                '**************************fin chiffrage_triangle_droit_masquant sur triangle_4 ****************************
            End If
            ' The third neighbour is found as in the first attempt: 53 pixels above, "b" edge,
            ' colour code 1 or 4. It fills chiffre4b and trh2.
            If trg2 = 1 Then
                '****************** chiffrage_triangle_inferieur_masquant sur triangle_4 ************************
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            '******************* fin chiffrage_triangle_inferieur_masquant sur triangle_4 *****************
            '**************  discriminassion_calcul_triangle_4_dans_l'espace_blanc *****************
            For h = 1 To 61
                ' The same exact-position overlap test, repeated here because the first one ran
                ' before this attempt moved the piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h
            'ici on cherche si le triangle bougé est identique à un autre sur le jeu on separe les triangle en quatres categories selon les retenues.
            If trg2 = 1 Then
                '***********************calcul_poser_(trg_2)********************************

                Dim fen2 As New calculseul
                ' The window rows below mirror the first attempt with the neighbours swapped,
                ' since here the anchor lies to the right of the piece.
                fen2.Show()

                ' Row 1 pairs the right-hand anchor's "g" value with the piece's own "d" value.
                If operation = 1 Then
                    fen2.chiffre1.Text = chiffre2g
                    fen2.chiffre2.Text = chiffre1d
                    fen2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            fen2.chiffre1.Text = chiffre2g
                            fen2.chiffre2.Text = chiffre1d
                        Else
                            fen2.chiffre1.Text = chiffre1d
                            fen2.chiffre2.Text = chiffre2g
                        End If
                        fen2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                fen2.chiffre1.Text = chiffre2g
                                fen2.chiffre2.Text = chiffre1d
                            Else
                                fen2.chiffre1.Text = chiffre1d
                                fen2.chiffre2.Text = chiffre2g
                            End If

                            fen2.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    fen2.chiffre1.Text = chiffre2g
                                    fen2.chiffre2.Text = chiffre1d
                                Else
                                    fen2.chiffre1.Text = chiffre1d
                                    fen2.chiffre2.Text = chiffre2g
                                End If
                                fen2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's "d" value with the piece's own "g" value.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fen2.chiffre3.Text = chiffre3d
                        fen2.chiffre4.Text = chiffre1g
                        fen2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fen2.chiffre3.Text = chiffre3d
                                fen2.chiffre4.Text = chiffre1g
                            Else
                                fen2.chiffre3.Text = chiffre1g
                                fen2.chiffre4.Text = chiffre3d
                            End If
                            fen2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    fen2.chiffre3.Text = chiffre3d
                                    fen2.chiffre4.Text = chiffre1g
                                Else
                                    fen2.chiffre3.Text = chiffre1g
                                    fen2.chiffre4.Text = chiffre3d
                                End If

                                fen2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        fen2.chiffre3.Text = chiffre3d
                                        fen2.chiffre4.Text = chiffre1g
                                    Else
                                        fen2.chiffre3.Text = chiffre1g
                                        fen2.chiffre4.Text = chiffre3d
                                    End If
                                    fen2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the upper neighbour's "b" value with the piece's "h" value, as in
                ' the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fen2.chiffre5.Text = chiffre4b
                        fen2.chiffre6.Text = chiffre1h
                        fen2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                fen2.chiffre5.Text = chiffre4b
                                fen2.chiffre6.Text = chiffre1h
                            Else
                                fen2.chiffre5.Text = chiffre1h
                                fen2.chiffre6.Text = chiffre4b
                            End If
                            fen2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    fen2.chiffre5.Text = chiffre4b
                                    fen2.chiffre6.Text = chiffre1h
                                Else
                                    fen2.chiffre5.Text = chiffre1h
                                    fen2.chiffre6.Text = chiffre4b
                                End If
                                fen2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        fen2.chiffre5.Text = chiffre4b
                                        fen2.chiffre6.Text = chiffre1h
                                    Else
                                        fen2.chiffre5.Text = chiffre1h
                                        fen2.chiffre6.Text = chiffre4b
                                    End If
                                    fen2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour are marked with "/" and disabled, just as for the first
                ' window.
                If trd2 = 0 Then
                    fen2.chiffre3.Text = "/"
                    fen2.chiffre4.Text = "/"
                    fen2.resultat2.Text = "/"
                    fen2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fen2.chiffre5.Text = "/"
                    fen2.chiffre6.Text = "/"
                    fen2.resultat3.Text = "/"
                    fen2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fen2.total.Text = "/"
                    fen2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: m1 and m2 always, m3 to m6 only for
                ' rows that exist.
                If chiffremultiple = 1 Then

                    fen2.m1.Text = nombrechiffre & " x"
                    fen2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fen2.m3.Text = nombrechiffre & " x"
                        fen2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fen2.m5.Text = nombrechiffre & " x"
                        fen2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '***********************fin_calcul_poser_(trg2)*********************************
        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, reached only when neither side anchor was found: place the piece 53
            ' pixels below a placed odd-suffixed triangle, matching its "b" edge with colour code
            ' 1 or 4. Example: candidate at Top 100, Left 200 and release at Top 150, Left 195
            ' gives 150-100-53 = -3 and 195-200 = -5, so the piece snaps to Top 153, Left 200.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle31_4.Top - ctrl.Top - 53 <= 10 And triangle31_4.Top - ctrl.Top - 53 >= -10 And triangle31_4.Left - ctrl.Left <= 10 And triangle31_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle31_4.Top = ctrl.Top + 53
                                        triangle31_4.Left = ctrl.Left
                                        triangle31_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second neighbour is a placed triangle exactly 30 pixels to the left at the same
            ' Top, examined on its "d" edge with colour code 3 or 4.
            If trg3 = 1 Then
                '***************** fin du triangle gauche masquant sur triangle_4 et par la suite poser mais non chiffrer ********************
                'ici triangle31_4 est masqué sur trd1
                '*********************  chiffrage_triangle_droit_masquant sur triangle_4 **********************
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
                '**************************fin chiffrage_triangle_droit_masquant sur triangle_4 ****************************
            End If
            ' The third contact in this attempt is the triangle 30 pixels to the right, not one
            ' above, because the anchor already occupies the upper side. Its "g" edge (colour code
            ' 2 or 4) fills chiffre4g and trh3.
            If trg3 = 1 Then
                '****************** chiffrage_triangle_inferieur_masquant sur triangle_4 ************************
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle31_4.Left + 30 = ctrl3.Left And triangle31_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            '******************* fin chiffrage_triangle_inferieur_masquant sur triangle_4 *****************
            '**************  discriminassion_calcul_triangle_4_dans_l'espace_blanc *****************
            For h = 1 To 61
                ' The exact-position overlap test is repeated after this attempt's snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i

            Next h
            'ici on cherche si le triangle bougé est identique à un autre sur le jeu on separe les triangle en quatres categories selon les retenues.
            If trg3 = 1 Then
                '***********************calcul_poser_(trg_3)********************************
                Dim fen3 As New calculseul
                ' In this window, row 1 uses the upper anchor, row 2 the left neighbour and row 3
                ' the right neighbour.
                fen3.Show()

                ' Row 1 pairs the upper anchor's "b" value with the piece's own "h" value.
                If operation = 1 Then
                    fen3.chiffre1.Text = chiffre2b
                    fen3.chiffre2.Text = chiffre1h
                    fen3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            fen3.chiffre1.Text = chiffre2b
                            fen3.chiffre2.Text = chiffre1h
                        Else
                            fen3.chiffre1.Text = chiffre1h
                            fen3.chiffre2.Text = chiffre2b
                        End If
                        fen3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                fen3.chiffre1.Text = chiffre2b
                                fen3.chiffre2.Text = chiffre1h
                            Else
                                fen3.chiffre1.Text = chiffre1h
                                fen3.chiffre2.Text = chiffre2b
                            End If

                            fen3.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2b > chiffre1h Then
                                    fen3.chiffre1.Text = chiffre2b
                                    fen3.chiffre2.Text = chiffre1h
                                Else
                                    fen3.chiffre1.Text = chiffre1h
                                    fen3.chiffre2.Text = chiffre2b
                                End If
                                fen3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's "d" value with the piece's own "g" value.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fen3.chiffre3.Text = chiffre3d
                        fen3.chiffre4.Text = chiffre1g
                        fen3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fen3.chiffre3.Text = chiffre3d
                                fen3.chiffre4.Text = chiffre1g
                            Else
                                fen3.chiffre3.Text = chiffre1g
                                fen3.chiffre4.Text = chiffre3d
                            End If
                            fen3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    fen3.chiffre3.Text = chiffre3d
                                    fen3.chiffre4.Text = chiffre1g
                                Else
                                    fen3.chiffre3.Text = chiffre1g
                                    fen3.chiffre4.Text = chiffre3d
                                End If

                                fen3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        fen3.chiffre3.Text = chiffre3d
                                        fen3.chiffre4.Text = chiffre1g
                                    Else
                                        fen3.chiffre3.Text = chiffre1g
                                        fen3.chiffre4.Text = chiffre3d
                                    End If
                                    fen3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's "g" value with the piece's own "d" value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fen3.chiffre5.Text = chiffre4g
                        fen3.chiffre6.Text = chiffre1d
                        fen3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                fen3.chiffre5.Text = chiffre4g
                                fen3.chiffre6.Text = chiffre1d
                            Else
                                fen3.chiffre5.Text = chiffre1d
                                fen3.chiffre6.Text = chiffre4g
                            End If
                            fen3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    fen3.chiffre5.Text = chiffre4g
                                    fen3.chiffre6.Text = chiffre1d
                                Else
                                    fen3.chiffre5.Text = chiffre1d
                                    fen3.chiffre6.Text = chiffre4g
                                End If
                                fen3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        fen3.chiffre5.Text = chiffre4g
                                        fen3.chiffre6.Text = chiffre1d
                                    Else
                                        fen3.chiffre5.Text = chiffre1d
                                        fen3.chiffre6.Text = chiffre4g
                                    End If
                                    fen3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing neighbours are marked with "/" and disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    fen3.chiffre3.Text = "/"
                    fen3.chiffre4.Text = "/"
                    fen3.resultat2.Text = "/"
                    fen3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fen3.chiffre5.Text = "/"
                    fen3.chiffre6.Text = "/"
                    fen3.resultat3.Text = "/"
                    fen3.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither extra neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    fen3.total.Text = "/"
                    fen3.total.Enabled = False
                End If
                ' The multiplier labels are applied with the same row rule as in the other
                ' windows.
                If chiffremultiple = 1 Then

                    fen3.m1.Text = nombrechiffre & " x"
                    fen3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fen3.m3.Text = nombrechiffre & " x"
                        fen3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fen3.m5.Text = nombrechiffre & " x"
                        fen3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt found an anchor, the piece returns to triangle31_1's position.
        ' Rejections earlier in the handler have already done this and exited, so they never reach
        ' this line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_4.Top = triangle31_1.Top
            triangle31_4.Left = triangle31_1.Left
        End If
        ' Only an accepted placement is counted. compteur shows the running total, and the number
        ' is assigned to Text through the implicit conversion that Option Strict Off allows.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
