' Handles a mouse release on the tile triangle20_3. It either swaps the tile for its alternate
' control, or tries to lock the tile against a tile that is already placed and then opens a
' calculation window built from the numbers on the touching sides. Placement runs as up to three
' passes in a fixed order: against the right side of a placed tile, else its left side, else on
' top of it. Each later pass runs only while every earlier anchor flag is still 0. Each pass snaps
' to an anchor within 10 pixels, then looks for exact neighbours 30 pixels sideways and 53 pixels
' down, then rejects any overlap with an odd-numbered locked tile. The flags, numbers, loop
' counters, couleur and chiffre are all declared outside this method; couleur_triangle and
' chiffrage take no arguments, so each is called right after couleur1 or chiffre is set, and the
' code then reads couleur or chiffred, chiffreg or chiffreh.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of the tile for any button; a button other than 1 or 2 skips only the
    ''' _mouseDown reset and still goes through the whole placement check.
    ''' </summary>
    Private Sub triangle20_3_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_3.MouseUpEvent
        ' The right button swaps this tile for triangle20_4. The handler stops there, so the
        ' placement checks below do not run for triangle20_3.
        If eventArgs.button = 2 Then
            triangle20_3.Visible = False
            triangle20_4.Visible = True
            ' BringToFront raises the swapped-in control to the top of its container's z-order, so
            ' it is drawn over any tile it overlaps.
            triangle20_4.BringToFront()
            Exit Sub
        End If

        If eventArgs.button = 1 Then
            ' Only a left release clears the drag flag; for any other button _mouseDown keeps its
            ' value.
            _mouseDown = False
        End If
        ' Every flag starts at 0 on each release. trg1/trd1/trh1 belong to the right-side pass,
        ' trg2/trd2/trh2 to the left-side pass and trg3/trd3/trh3 to the top pass. The g flag
        ' marks the snapped anchor, and d and h mark extra neighbours. Without this reset, a flag
        ' left over from an earlier drop would steer this drop into the wrong pass and the wrong
        ' window rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this tile's own sides, as the rows further down show: chiffre1g
        ' is paired with the anchor's d value, chiffre1d with a g value found 30 pixels away, and
        ' chiffre1b with the h value of the tile found below.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 7

        '----------------------------------------------------------------------
        'vérif de placement triangle droit
        '----------------------------------------------------------------------

        For a = 1 To 61
            ' Only even-numbered controls (_2, _4, _6) are anchor candidates. For a = 1..61 that
            ' is up to 183 names, and each name is compared with every control in Panel1, so the
            ' search grows with the number of controls in the panel.
            For b = 2 To 6 Step 2
                ' Names are built like "triangle5_2"; an index outside 1..61 or an odd suffix is
                ' never examined by this scan.
                triangle = "triangle" & a & "_" & b
                For Each Ctrl In Panel1.Controls
                    If Ctrl.Name = triangle Then
                        ' A candidate must already be locked (Enabled = False, the same state this
                        ' handler gives a tile when it snaps) and must sit high enough. With, for
                        ' example, socle1.Top = 500 and triangle1_1.Height = 53, only anchors with
                        ' Top below 447 qualify, so tiles resting at socle1's level are skipped.
                        If Ctrl.Enabled = False And Ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight-character "triangle" prefix and
                            ' keeps the index part, so "triangle5_2" gives "coul5_2d"; 12 only
                            ' caps the length. The last letter picks the side: d goes with the +30
                            ' offset in this pass, g with the -30 offset, and h with the vertical
                            ' 53-pixel offset.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle has no parameters, so couleur1 must be assigned
                            ' before the call, and couleur is read only after it.
                            couleur_triangle()
                            ' Snap window: the tile must lie within 10 pixels, both ways, of the
                            ' spot 30 pixels right of the anchor. Example: anchor at Left 100, Top
                            ' 200 and a drop at Left 135, Top 195 give 135-130 = 5 and 195-200 =
                            ' -5, both inside, so the tile snaps to Left 130, Top 200.
                            If triangle20_3.Top - Ctrl.Top <= 10 And triangle20_3.Top - Ctrl.Top >= -10 And triangle20_3.Left - (Ctrl.Left + 30) <= 10 And triangle20_3.Left - (Ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 accepts this join. Elsewhere, 2 or 4 accepts
                                ' a g key and 3 or 4 an h key, so a value of 4 passes every side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes no arguments: chiffre holds the same
                                    ' "coul…d" key, and the side's number is then read from
                                    ' chiffred into chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly, which the neighbour checks
                                    ' below rely on because they use equality rather than a
                                    ' window.
                                    triangle20_3.Top = Ctrl.Top
                                    triangle20_3.Left = Ctrl.Left + 30
                                    triangle20_3.Enabled = False
                                    ' The loops keep going after a match. If several anchors fall
                                    ' inside the window, the last one in name order decides the
                                    ' final position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the tile on triangle20_2's position
                                    ' and ends the handler, before the counter or any window is
                                    ' touched.
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next Ctrl
            Next b
        Next a
        '----------------------------------------------------------------------
        'vérif de placement triangle gauche
        '----------------------------------------------------------------------

        If trg1 = 1 Then
            ' Runs only after a right-side snap; this and the next check add extra rows to the
            ' window.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each Ctrl2 In Panel1.Controls
                        If Ctrl2.Name = triangle2 Then
                            If Ctrl2.Enabled = False Then
                                ' The key ends in g, the side that this pass tests at the +30
                                ' offset.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only. With the tile at Left 130, Top 200, a
                                ' neighbour must be at exactly Left 160, Top 200; Left 159 does
                                ' not count. The anchor at Left 100 can never match here.
                                If triangle20_3.Left + 30 = Ctrl2.Left And triangle20_3.Top = Ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g fills row two of the calculation window,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, this path also sets Enabled
                                        ' back to True, undoing the locked state that the snap
                                        ' gave the tile.
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next Ctrl2
                Next d
            Next c
        End If

        '----------------------------------------------------------------------
        'vérif de placement triangle haut
        '----------------------------------------------------------------------

        If trg1 = 1 Then
            ' The lower-neighbour check also runs only after the right-side snap.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each Ctrl3 In Panel1.Controls
                        If Ctrl3.Name = triangle3 Then
                            If Ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must be exactly 53 pixels below on the same
                                ' Left; a tile at Top 200 needs a neighbour at Top 253.
                                If triangle20_3.Top + 53 = Ctrl3.Top And triangle20_3.Left = Ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h fills row three, paired with chiffre1b.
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
                    Next Ctrl3
                Next g
            Next f
        End If

        ' Overlap guard: it checks whether an odd-numbered control (_1, _3, _5) is locked at
        ' exactly the tile's position. It runs whether or not this pass snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each Ctrl4 In Panel1.Controls
                    If Ctrl4.Name = triangle4 Then
                        If Ctrl4.Enabled = False Then
                            ' The name test excludes triangle20_3 itself. It falls inside this
                            ' range (h = 20, i = 3), and once locked it would always match its own
                            ' position.
                            If triangle20_3.Top = Ctrl4.Top And triangle20_3.Left = Ctrl4.Left And Ctrl4.Name <> "triangle20_3" Then
                                ' The tile is unlocked and moved back to triangle20_2's position,
                                ' and the handler ends before any window opens or the counter
                                ' changes.
                                triangle20_3.Enabled = True
                                triangle20_3.Top = triangle20_2.Top
                                triangle20_3.Left = triangle20_2.Left
                                triangle20_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next Ctrl4
            Next i
        Next h


        'On calcule le nombre de chiffres présents sur le triangle droit
        '---------------------------------------------------------------
        If trg1 = 1 Then
            ' Each release that snaps opens a new calculseul window; calcul1 is local, so this
            ' handler keeps no reference once it returns.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' operation picks the sign written into signe1: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Any other value leaves row one's number fields as they are.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number goes in the first field; chiffre2d = 3 and
                ' chiffre1g = 7 shows "7 - 3". On a tie the else branch puts chiffre1g first,
                ' which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) is 1 or 2; for example Rnd = 0.73 gives Int(2.46) = 2, which
                ' swaps the order. Factor order does not change the product, so only the display
                ' varies.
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
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two is filled only when the +30 neighbour was found in this pass; it uses the
            ' same sign and ordering rules as row one.
            If trd1 = 1 Then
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
            ' Row three is filled only when the tile below was found.
            If trh1 = 1 Then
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
            ' A missing row is shown as slashes and its answer box is disabled, so only rows with
            ' a real pair take an answer.
            If trd1 = 0 Then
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
            ' With only row one present there is nothing to combine, so the total box is blanked
            ' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row's number fields get a multiplier label;
            ' nombrechiffre = 3 gives "3 x". Row one is always labelled, rows two and three only
            ' when their flag is set.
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


        '----------------------------------------------------------------------
        'vérif de placement triangle gauche si le droit est inactif
        '----------------------------------------------------------------------

        If trg1 = 0 Then
            ' Second pass, reached only when no right-side anchor was found. It uses the same
            ' candidates and filters as the first, but tests the anchor's g side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then
                            If Ctrl.Enabled = False And Ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is now 30 pixels left of the anchor. An anchor
                                ' at Left 100, Top 200 and a drop at Left 75, Top 208 give 75-70 =
                                ' 5 and 208-200 = 8, so the tile snaps to Left 70, Top 200.
                                If triangle20_3.Top - Ctrl.Top <= 10 And triangle20_3.Top - Ctrl.Top >= -10 And triangle20_3.Left - (Ctrl.Left - 30) <= 10 And triangle20_3.Left - (Ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_3.Top = Ctrl.Top
                                        triangle20_3.Left = Ctrl.Left - 30
                                        triangle20_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap; this handler
                                        ' neither reads nor resets it.
                                        gauche = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next Ctrl
                Next b
            Next a

            '----------------------------------------------------------------------
            'vérif de placement triangle droit
            '----------------------------------------------------------------------

            If trg2 = 1 Then
                ' Runs only after a left-side snap.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = triangle2 Then
                                If Ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels further left. With
                                    ' the tile at Left 70, Top 200 it must be at Left 40, Top 200;
                                    ' its d key must give couleur 1 or 4.
                                    If triangle20_3.Left - 30 = Ctrl2.Left And triangle20_3.Top = Ctrl2.Top Then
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
                        Next Ctrl2
                    Next d
                Next c
            End If

            '----------------------------------------------------------------------
            'vérif de placement triangle haut
            '----------------------------------------------------------------------

            If trg2 = 1 Then
                ' The lower-neighbour rule is the same as in the first pass, here setting trh2. It
                ' shares chiffre4h with the first pass; only one pass can snap per release,
                ' because each later pass needs the earlier anchor flags at 0.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = triangle3 Then
                                If Ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_3.Top + 53 = Ctrl3.Top And triangle20_3.Left = Ctrl3.Left Then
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
                        Next Ctrl3
                    Next g
                Next f
            End If

            ' Same overlap guard as after the first pass; it also runs when this pass found no
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = triangle4 Then
                            If Ctrl4.Enabled = False Then
                                If triangle20_3.Top = Ctrl4.Top And triangle20_3.Left = Ctrl4.Left And Ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h

            ' Window for a left-side join: row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b. The sign,
            ' ordering, slash and label rules match the first window.
            If trg2 = 1 Then
                'On calcule le nombre de chiffres présents sur le triangle gauche
                '---------------------------------------------------------------
                Dim calcul2 As New calculseul
                calcul2.Show()
                ' For - and :, and for the random swap under x, the same choices as the first
                ' window apply to this pair.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Row two appears only when the -30 neighbour set trd2.
                If trd2 = 1 Then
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
                ' Row three appears only when the tile below set trh2.
                If trh2 = 1 Then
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
                ' Rows without a neighbour are shown as slashes, and their answer boxes are
                ' disabled.
                If trd2 = 0 Then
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
                ' Multiplier labels follow the same rule as the first window, keyed on trd2 and
                ' trh2.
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


        '----------------------------------------------------------------------
        'vérif de placement triangle haut si droite et gauche sont inactifs
        '----------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then

            ' Third pass, only when neither side snapped: the tile is tested as sitting on top of
            ' a locked tile, using the anchor's h key and couleur 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then
                            If Ctrl.Enabled = False And Ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on the spot 53 pixels above the anchor. An
                                ' anchor at Top 300, Left 100 and a drop at Top 250, Left 104 give
                                ' 250-300+53 = 3 and 104-100 = 4, so the tile snaps to Top 247,
                                ' Left 100.
                                If triangle20_3.Top - Ctrl.Top + 53 <= 10 And triangle20_3.Top - Ctrl.Top + 53 >= -10 And triangle20_3.Left - Ctrl.Left <= 10 And triangle20_3.Left - Ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping puts the tile exactly 53 pixels above the
                                        ' anchor, the same vertical step that the other passes use
                                        ' to find the tile below.
                                        triangle20_3.Top = Ctrl.Top - 53
                                        triangle20_3.Left = Ctrl.Left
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
                    Next Ctrl
                Next b
            Next a

            ' Runs only after a top snap; both side-neighbour checks below report through trd3.
            If trg3 = 1 Then
                '----------------------------------------------------------------------
                'vérif de placement triangle gauche
                '----------------------------------------------------------------------

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = triangle2 Then
                                If Ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A neighbour at exactly Left - 30 on the same Top, with a d
                                    ' key and couleur 1 or 4, stores chiffre3d.
                                    If triangle20_3.Left - 30 = Ctrl2.Left And triangle20_3.Top = Ctrl2.Top Then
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
                        Next Ctrl2
                    Next d
                Next c
            End If

            '----------------------------------------------------------------------
            'vérif de placement triangle droite
            '----------------------------------------------------------------------

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = triangle3 Then
                                If Ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A neighbour at exactly Left + 30 on the same Top, with a g
                                    ' key and couleur 2 or 4, stores chiffre3g; it sets the same
                                    ' trd3 flag as the -30 check.
                                    If triangle20_3.Left + 30 = Ctrl3.Left And triangle20_3.Top = Ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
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
                        Next Ctrl3
                    Next g
                Next f
            End If

            ' Same overlap guard again, run whether or not the top pass snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = triangle4 Then
                            If Ctrl4.Enabled = False Then
                                If triangle20_3.Top = Ctrl4.Top And triangle20_3.Left = Ctrl4.Left And Ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h


            ' Window for a top join: row one pairs chiffre2h with chiffre1b, and row two shows
            ' chiffre3d with chiffre1g when trd3 is 1.
            If trg3 = 1 Then

                'On calcule le nombre de chiffres présents sur le triangle haut
                '---------------------------------------------------------------
                Dim calcul3 As New calculseul
                calcul3.Show()
                ' The sign and ordering choices follow the same rules as the other two windows.
                If operation = 1 Then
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
                If trd3 = 1 Then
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
                ' This pass has no lower-neighbour search, so trh3 keeps the 0 from the reset and
                ' the slash branch below fills row three.
                If trh3 = 1 Then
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
                ' The slash and disabled-box rules are the same as in the other windows.
                If trd3 = 0 Then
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
                ' Multiplier labels follow trd3 and trh3 in the same way.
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


        ' The counter grows by one for each release that snaps in any pass; every rejection leaves
        ' earlier through Exit Sub and never reaches this. Option Strict Off lets the counter
        ' value go into Text with an implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no pass found an anchor, the tile returns to triangle20_2's position and its
        ' Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_3.Top = triangle20_2.Top
            triangle20_3.Left = triangle20_2.Left
        End If
    End Sub

End Class
