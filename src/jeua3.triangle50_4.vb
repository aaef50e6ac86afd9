' Handles the end of a drag of tile triangle50_4 on Panel1. It tries to attach the tile to an
' already placed tile and checks that the sides that touch are compatible. It then opens a
' calculseul window with one arithmetic pair for each touching side. Disabled controls count as
' placed tiles: neighbours are found by building names triangle{n}_{1|3|5} and scanning
' Panel1.Controls, while names ending in 2, 4 or 6 are only checked for sitting on the same spot.
' Three placements are tried in order (right of a placed tile, left of it, then below it), each
' only if the earlier ones did not attach. A refused drop sends the tile back to triangle50_1's
' position, and an accepted one raises the counter shown in compteur.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile, so it re-checks the tile's whole neighbourhood on
    ''' each drop. Nothing is remembered from a previous drop except what the placed tiles' Enabled
    ''' flags and positions hold.
    ''' </summary>
    Private Sub triangle50_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_4.MouseUpEvent
        ' A right click swaps this tile for triangle50_5 and brings that one to the front. The
        ' attachment checks below do not run on triangle50_4.
        If e.button = 2 Then
            triangle50_4.Visible = False
            triangle50_5.Visible = True
            triangle50_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag state kept in _mouseDown. Any other button that is not 2 skips
        ' this and still runs the full attachment logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each trg/trd/trh flag records whether one contact was found in this drop. The digit
        ' picks the placement: 1 for right of a tile, 2 for left, 3 for below. Later code fills
        ' the second and third rows of the calculation window only when the matching flag is 1, so
        ' all of them start at 0 here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle50_4's own three values. Each is written beside the value read from
        ' the neighbour side it touches: chiffre1g against the tile on its left, chiffre1d against
        ' the tile on its right, chiffre1h against the tile above.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5
        ' First placement attempt, to the right of a placed tile. Every name triangle1_1 …
        ' triangle61_5 with an odd suffix is built and matched against Panel1.Controls. Names with
        ' no control are simply never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' String concatenation gives names such as "triangle12_3". Mid from position 9
                ' then cuts off the eight letters of "triangle", leaving "12_3" to build the coul…
                ' keys below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled tile can be an anchor, and only while the dragged tile's
                        ' Top is more than one tile height above socle1. For example, with
                        ' socle1.Top = 400 and triangle1_1.Height = 50, a drop at Top 360 is
                        ' ignored here, and only a drop at Top below 350 can attach.
                        If ctrl.Enabled = False And triangle50_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' couleur_triangle is called with couleur1 set and its answer is read
                            ' from couleur. The key is the anchor's suffix plus "d", e.g.
                            ' "coul12_3d". It is looked up for every disabled candidate, before
                            ' the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap zone: the drop must be within 10 px of (anchor.Left + 30,
                            ' anchor.Top), bounds included. Example: anchor at Left 200, Top 100,
                            ' drop at Left 236, Top 95. Then 236 − 230 = 6 and 95 − 100 = −5, both
                            ' inside, so the tile will snap to (230, 100).
                            If (triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10) And (triangle50_4.Left - (ctrl.Left + 30) <= 10 And triangle50_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colours 3 and 4 on the anchor's "d" side accept a tile on
                                ' that side. Any other value inside the snap zone is a refusal
                                ' that ends the whole drop at once.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage works like couleur_triangle: chiffre carries the
                                    ' key in, and the anchor's value comes back in chiffred. That
                                    ' value is saved in chiffre2d as the first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved to the exact offset, not left at the drop
                                    ' point. The later neighbour searches compare positions with
                                    ' strict equality and depend on this.
                                    triangle50_4.Top = ctrl.Top
                                    triangle50_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle50_4 itself as placed, so drops of
                                    ' other tiles will treat it as an anchor. The refusal branches
                                    ' further down must set Enabled back to True when they undo
                                    ' this.
                                    triangle50_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Refusal: the tile goes back to triangle50_1's position. It
                                    ' is still enabled here because it was never snapped, so only
                                    ' the position changes.
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After snapping right of an anchor, look for a second placed tile exactly 30 px further
        ' right at the same Top. It would touch triangle50_4's other side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the side that matters is its "g" side. The
                                ' same couleur_triangle/couleur exchange is used with a "g" key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality, no tolerance: only a tile sitting precisely on
                                ' the 30 px grid next to the snapped position counts.
                                If triangle50_4.Left + 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                    ' The accepted colours for a "g" side are 1 to 4, which is
                                    ' wider than the 3 or 4 needed on a "d" side. Any other value
                                    ' rejects the whole placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Saved as the first operand of row 2, later paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection after the snap: undo the move and set Enabled
                                        ' back to True, because step 45 already disabled the tile.
                                        ' Without this the tile would stay marked as placed at its
                                        ' home position.
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third contact for the right placement: a placed tile exactly 53 px above at the same
        ' Left, whose "b" side faces triangle50_4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                    ' A "b" side accepts only colours 1 and 4. Anything else
                                    ' undoes the snap the same way as the right-hand check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' First operand of row 3, later paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not the tile attached: any disabled tile with an even
        ' suffix that sits exactly where triangle50_4 now is blocks the drop. The name test on 123
        ' stops triangle50_4, which has an even suffix itself and may have just been disabled,
        ' from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle50_4" Then
                                ' Enabled is set to True both before and after the move. The tile
                                ' ends up enabled at triangle50_1's position whichever snap
                                ' happened earlier.
                                triangle50_4.Enabled = True
                                triangle50_4.Top = triangle50_1.Top
                                triangle50_4.Left = triangle50_1.Left
                                triangle50_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attached on the right, so build the calculation window. Row 1 always exists because the
        ' anchor touched the tile. Rows 2 and 3 exist only if trd1/trh1 found their neighbours.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on every accepted drop. Nothing here closes
            ' earlier ones or keeps a reference to them.
            Dim fenetre_calcul As New calculseul
            fenetre_calcul.Show()

            ' operation picks the sign. 1 is "+" with the neighbour's value first. 2 is "-" and 4
            ' is ":", both with the larger value first, so 3 and 7 display as 7 and 3. 3 is "x"
            ' with a random order.
            If operation = 1 Then
                fenetre_calcul.chiffre1.Text = chiffre2d
                fenetre_calcul.chiffre2.Text = chiffre1g
                fenetre_calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    fenetre_calcul.chiffre1.Text = chiffre2d
                    fenetre_calcul.chiffre2.Text = chiffre1g
                Else
                    fenetre_calcul.chiffre1.Text = chiffre1g
                    fenetre_calcul.chiffre2.Text = chiffre2d
                End If
                fenetre_calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) can only be 1 or 2,
                ' because Rnd is in [0, 1). So each order is chosen about half the time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre_calcul.chiffre1.Text = chiffre2d
                    fenetre_calcul.chiffre2.Text = chiffre1g
                Else
                    fenetre_calcul.chiffre1.Text = chiffre1g
                    fenetre_calcul.chiffre2.Text = chiffre2d
                End If
                fenetre_calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fenetre_calcul.chiffre1.Text = chiffre2d
                    fenetre_calcul.chiffre2.Text = chiffre1g
                Else
                    fenetre_calcul.chiffre1.Text = chiffre1g
                    fenetre_calcul.chiffre2.Text = chiffre2d
                End If
                fenetre_calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's value chiffre3g with this tile's chiffre1d,
            ' using the same operand-ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre_calcul.chiffre3.Text = chiffre3g
                    fenetre_calcul.chiffre4.Text = chiffre1d
                    fenetre_calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre_calcul.chiffre3.Text = chiffre3g
                        fenetre_calcul.chiffre4.Text = chiffre1d
                    Else
                        fenetre_calcul.chiffre3.Text = chiffre1d
                        fenetre_calcul.chiffre4.Text = chiffre3g
                    End If
                    fenetre_calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre3.Text = chiffre3g
                        fenetre_calcul.chiffre4.Text = chiffre1d
                    Else
                        fenetre_calcul.chiffre3.Text = chiffre1d
                        fenetre_calcul.chiffre4.Text = chiffre3g
                    End If
                    fenetre_calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre_calcul.chiffre3.Text = chiffre3g
                        fenetre_calcul.chiffre4.Text = chiffre1d
                    Else
                        fenetre_calcul.chiffre3.Text = chiffre1d
                        fenetre_calcul.chiffre4.Text = chiffre3g
                    End If
                    fenetre_calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre_calcul.chiffre5.Text = chiffre4b
                    fenetre_calcul.chiffre6.Text = chiffre1h
                    fenetre_calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre_calcul.chiffre5.Text = chiffre4b
                        fenetre_calcul.chiffre6.Text = chiffre1h
                    Else
                        fenetre_calcul.chiffre5.Text = chiffre1h
                        fenetre_calcul.chiffre6.Text = chiffre4b
                    End If
                    fenetre_calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre5.Text = chiffre4b
                        fenetre_calcul.chiffre6.Text = chiffre1h
                    Else
                        fenetre_calcul.chiffre5.Text = chiffre1h
                        fenetre_calcul.chiffre6.Text = chiffre4b
                    End If
                    fenetre_calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre_calcul.chiffre5.Text = chiffre4b
                        fenetre_calcul.chiffre6.Text = chiffre1h
                    Else
                        fenetre_calcul.chiffre5.Text = chiffre1h
                        fenetre_calcul.chiffre6.Text = chiffre4b
                    End If
                    fenetre_calcul.signe3.Text = ":"
                End If
            End If
            ' A missing contact shows "/" in its operands and result and disables that result box,
            ' so only the rows that exist can be filled in.
            If trd1 = 0 Then
                fenetre_calcul.chiffre3.Text = "/"
                fenetre_calcul.chiffre4.Text = "/"
                fenetre_calcul.resultat2.Text = "/"
                fenetre_calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre_calcul.chiffre5.Text = "/"
                fenetre_calcul.chiffre6.Text = "/"
                fenetre_calcul.resultat3.Text = "/"
                fenetre_calcul.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is also blanked and disabled, since a single
            ' row needs no total.
            If trd1 = 0 And trh1 = 0 Then
                fenetre_calcul.total.Text = "/"
                fenetre_calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand used gets a "<nombrechiffre> x" label.
            ' Labels for rows 2 and 3 are set only if those rows exist.
            If chiffremultiple = 1 Then
                fenetre_calcul.m1.Text = nombrechiffre & " x"
                fenetre_calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre_calcul.m3.Text = nombrechiffre & " x"
                    fenetre_calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre_calcul.m5.Text = nombrechiffre & " x"
                    fenetre_calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement attempt, to the left of a placed tile. It runs only if the right
        ' placement did not attach. The scan is the same, but the target is anchor.Left − 30 and
        ' the anchor's "g" side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Snap zone is ±10 px around (anchor.Left − 30, anchor.Top).
                                ' Example: anchor at Left 200, Top 100, drop at (165, 108): 165 −
                                ' 170 = −5 and 8 are inside, so the tile snaps to (170, 100).
                                If (triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10) And (triangle50_4.Left - (ctrl.Left - 30) <= 10 And triangle50_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's "g" side accepts colours 1 to 4, as in the
                                    ' right-attachment neighbour check. Other values reject the
                                    ' drop with the tile still enabled.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Row 1 operand for this placement, paired with chiffre1d
                                        ' because the anchor is on triangle50_4's right.
                                        chiffre2g = chiffreg
                                        triangle50_4.Top = ctrl.Top
                                        triangle50_4.Left = ctrl.Left - 30
                                        triangle50_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not read
                                        ' here. It is left at 1 for other code.
                                        gauche = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile snapped left of the anchor, look for a placed tile exactly 30 px
            ' further left. Its "d" side touches triangle50_4's left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        ' A "d" side accepts colours 3 or 4 only. A mismatch
                                        ' undoes the snap and re-enables the tile.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' Shared with the below placement, which also writes
                                            ' chiffre3d. Only the placement that attached in this
                                            ' drop reaches the window code that reads it.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour for the left placement: same Left, exactly 53 px higher, "b" side
            ' with colours 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard against disabled even-suffix tiles, now for the left-snapped
            ' position. It only runs when the right placement did not attach.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And ctrl4.Name <> "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the left placement. The pairs are mirrored compared with the right
            ' placement: the anchor's value against chiffre1d, the left neighbour's against
            ' chiffre1g, and the upper tile's against chiffre1h.
            If trg2 = 1 Then
                Dim fenetre_calcul_gauche As New calculseul
                fenetre_calcul_gauche.Show()

                If operation = 1 Then
                    fenetre_calcul_gauche.chiffre1.Text = chiffre2g
                    fenetre_calcul_gauche.chiffre2.Text = chiffre1d
                    fenetre_calcul_gauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The same rules as the right placement: larger value first for "-" and ":",
                    ' random order for "x".
                    If chiffre2g > chiffre1d Then
                        fenetre_calcul_gauche.chiffre1.Text = chiffre2g
                        fenetre_calcul_gauche.chiffre2.Text = chiffre1d
                    Else
                        fenetre_calcul_gauche.chiffre1.Text = chiffre1d
                        fenetre_calcul_gauche.chiffre2.Text = chiffre2g
                    End If
                    fenetre_calcul_gauche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul_gauche.chiffre1.Text = chiffre2g
                        fenetre_calcul_gauche.chiffre2.Text = chiffre1d
                    Else
                        fenetre_calcul_gauche.chiffre1.Text = chiffre1d
                        fenetre_calcul_gauche.chiffre2.Text = chiffre2g
                    End If
                    fenetre_calcul_gauche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre_calcul_gauche.chiffre1.Text = chiffre2g
                        fenetre_calcul_gauche.chiffre2.Text = chiffre1d
                    Else
                        fenetre_calcul_gauche.chiffre1.Text = chiffre1d
                        fenetre_calcul_gauche.chiffre2.Text = chiffre2g
                    End If
                    fenetre_calcul_gauche.signe1.Text = ":"
                End If
                ' Row 2 exists only if a tile was found 30 px to the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre_calcul_gauche.chiffre3.Text = chiffre3d
                        fenetre_calcul_gauche.chiffre4.Text = chiffre1g
                        fenetre_calcul_gauche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre_calcul_gauche.chiffre3.Text = chiffre3d
                            fenetre_calcul_gauche.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_gauche.chiffre3.Text = chiffre1g
                            fenetre_calcul_gauche.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_gauche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre_calcul_gauche.chiffre3.Text = chiffre3d
                            fenetre_calcul_gauche.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_gauche.chiffre3.Text = chiffre1g
                            fenetre_calcul_gauche.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_gauche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre_calcul_gauche.chiffre3.Text = chiffre3d
                            fenetre_calcul_gauche.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_gauche.chiffre3.Text = chiffre1g
                            fenetre_calcul_gauche.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_gauche.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only if a tile was found 53 px above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre_calcul_gauche.chiffre5.Text = chiffre4b
                        fenetre_calcul_gauche.chiffre6.Text = chiffre1h
                        fenetre_calcul_gauche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre_calcul_gauche.chiffre5.Text = chiffre4b
                            fenetre_calcul_gauche.chiffre6.Text = chiffre1h
                        Else
                            fenetre_calcul_gauche.chiffre5.Text = chiffre1h
                            fenetre_calcul_gauche.chiffre6.Text = chiffre4b
                        End If
                        fenetre_calcul_gauche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre_calcul_gauche.chiffre5.Text = chiffre4b
                            fenetre_calcul_gauche.chiffre6.Text = chiffre1h
                        Else
                            fenetre_calcul_gauche.chiffre5.Text = chiffre1h
                            fenetre_calcul_gauche.chiffre6.Text = chiffre4b
                        End If
                        fenetre_calcul_gauche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre_calcul_gauche.chiffre5.Text = chiffre4b
                            fenetre_calcul_gauche.chiffre6.Text = chiffre1h
                        Else
                            fenetre_calcul_gauche.chiffre5.Text = chiffre1h
                            fenetre_calcul_gauche.chiffre6.Text = chiffre4b
                        End If
                        fenetre_calcul_gauche.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked with "/" and their result boxes disabled, as in the
                ' right placement's window.
                If trd2 = 0 Then
                    fenetre_calcul_gauche.chiffre3.Text = "/"
                    fenetre_calcul_gauche.chiffre4.Text = "/"
                    fenetre_calcul_gauche.resultat2.Text = "/"
                    fenetre_calcul_gauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre_calcul_gauche.chiffre5.Text = "/"
                    fenetre_calcul_gauche.chiffre6.Text = "/"
                    fenetre_calcul_gauche.resultat3.Text = "/"
                    fenetre_calcul_gauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre_calcul_gauche.total.Text = "/"
                    fenetre_calcul_gauche.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule: rows 1 always, rows 2 and 3 only when
                ' present.
                If chiffremultiple = 1 Then
                    fenetre_calcul_gauche.m1.Text = nombrechiffre & " x"
                    fenetre_calcul_gauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre_calcul_gauche.m3.Text = nombrechiffre & " x"
                        fenetre_calcul_gauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre_calcul_gauche.m5.Text = nombrechiffre & " x"
                        fenetre_calcul_gauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement attempt, under a placed tile. It runs only when neither side placement
        ' attached. The target is (anchor.Left, anchor.Top + 53), using the anchor's "b" side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Subtracting 53 before the ±10 test centres the zone one row
                                ' below the anchor. Example: anchor Top 100, Left 200, drop at
                                ' (195, 160): 160 − 100 − 53 = 7 and −5 are inside, so the tile
                                ' snaps to (200, 153).
                                If (triangle50_4.Top - ctrl.Top - 53 <= 10 And triangle50_4.Top - ctrl.Top - 53 >= -10) And (triangle50_4.Left - ctrl.Left <= 10 And triangle50_4.Left - ctrl.Left >= -10) Then
                                    ' A "b" side accepts colours 1 or 4. Any other value in range
                                    ' sends the tile home and ends the drop.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' Row 1 operand for this placement, paired with chiffre1h
                                        ' because the anchor is above.
                                        chiffre2b = chiffreb
                                        triangle50_4.Top = ctrl.Top + 53
                                        triangle50_4.Left = ctrl.Left
                                        triangle50_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the below placement, the side neighbours are also checked. A tile exactly 30 px
            ' to the left contributes its "d" side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' Reuses chiffre3d, the same field the left placement
                                            ' writes. Only one placement attaches per drop, so the
                                            ' values do not mix.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Tile exactly 30 px to the right, contributing its "g" side, accepted for colours 1
            ' to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle50_4.Left + 30 = ctrl3.Left And triangle50_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' First operand of row 3 for this placement, paired
                                            ' with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the below position, identical to the earlier ones.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the below placement: the anchor above against chiffre1h, the left
            ' neighbour against chiffre1g, the right neighbour against chiffre1d.
            If trg3 = 1 Then
                Dim fenetre_calcul_bas As New calculseul
                fenetre_calcul_bas.Show()

                If operation = 1 Then
                    fenetre_calcul_bas.chiffre1.Text = chiffre2b
                    fenetre_calcul_bas.chiffre2.Text = chiffre1h
                    fenetre_calcul_bas.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same ordering rules: larger first for "-" and ":", so no subtraction or
                    ' division is shown smaller-by-larger.
                    If chiffre2b > chiffre1h Then
                        fenetre_calcul_bas.chiffre1.Text = chiffre2b
                        fenetre_calcul_bas.chiffre2.Text = chiffre1h
                    Else
                        fenetre_calcul_bas.chiffre1.Text = chiffre1h
                        fenetre_calcul_bas.chiffre2.Text = chiffre2b
                    End If
                    fenetre_calcul_bas.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul_bas.chiffre1.Text = chiffre2b
                        fenetre_calcul_bas.chiffre2.Text = chiffre1h
                    Else
                        fenetre_calcul_bas.chiffre1.Text = chiffre1h
                        fenetre_calcul_bas.chiffre2.Text = chiffre2b
                    End If
                    fenetre_calcul_bas.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre_calcul_bas.chiffre1.Text = chiffre2b
                        fenetre_calcul_bas.chiffre2.Text = chiffre1h
                    Else
                        fenetre_calcul_bas.chiffre1.Text = chiffre1h
                        fenetre_calcul_bas.chiffre2.Text = chiffre2b
                    End If
                    fenetre_calcul_bas.signe1.Text = ":"
                End If
                ' Row 2 exists only if a tile was found 30 px to the left.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre_calcul_bas.chiffre3.Text = chiffre3d
                        fenetre_calcul_bas.chiffre4.Text = chiffre1g
                        fenetre_calcul_bas.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre_calcul_bas.chiffre3.Text = chiffre3d
                            fenetre_calcul_bas.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_bas.chiffre3.Text = chiffre1g
                            fenetre_calcul_bas.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_bas.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre_calcul_bas.chiffre3.Text = chiffre3d
                            fenetre_calcul_bas.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_bas.chiffre3.Text = chiffre1g
                            fenetre_calcul_bas.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_bas.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre_calcul_bas.chiffre3.Text = chiffre3d
                            fenetre_calcul_bas.chiffre4.Text = chiffre1g
                        Else
                            fenetre_calcul_bas.chiffre3.Text = chiffre1g
                            fenetre_calcul_bas.chiffre4.Text = chiffre3d
                        End If
                        fenetre_calcul_bas.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only if a tile was found 30 px to the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre_calcul_bas.chiffre5.Text = chiffre4g
                        fenetre_calcul_bas.chiffre6.Text = chiffre1d
                        fenetre_calcul_bas.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre_calcul_bas.chiffre5.Text = chiffre4g
                            fenetre_calcul_bas.chiffre6.Text = chiffre1d
                        Else
                            fenetre_calcul_bas.chiffre5.Text = chiffre1d
                            fenetre_calcul_bas.chiffre6.Text = chiffre4g
                        End If
                        fenetre_calcul_bas.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre_calcul_bas.chiffre5.Text = chiffre4g
                            fenetre_calcul_bas.chiffre6.Text = chiffre1d
                        Else
                            fenetre_calcul_bas.chiffre5.Text = chiffre1d
                            fenetre_calcul_bas.chiffre6.Text = chiffre4g
                        End If
                        fenetre_calcul_bas.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre_calcul_bas.chiffre5.Text = chiffre4g
                            fenetre_calcul_bas.chiffre6.Text = chiffre1d
                        Else
                            fenetre_calcul_bas.chiffre5.Text = chiffre1d
                            fenetre_calcul_bas.chiffre6.Text = chiffre4g
                        End If
                        fenetre_calcul_bas.signe3.Text = ":"
                    End If
                End If
                ' Blank out and disable the rows with no contact, and the total when only row 1
                ' remains.
                If trd3 = 0 Then
                    fenetre_calcul_bas.chiffre3.Text = "/"
                    fenetre_calcul_bas.chiffre4.Text = "/"
                    fenetre_calcul_bas.resultat2.Text = "/"
                    fenetre_calcul_bas.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre_calcul_bas.chiffre5.Text = "/"
                    fenetre_calcul_bas.chiffre6.Text = "/"
                    fenetre_calcul_bas.resultat3.Text = "/"
                    fenetre_calcul_bas.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre_calcul_bas.total.Text = "/"
                    fenetre_calcul_bas.total.Enabled = False
                End If
                ' Multiplier labels for the rows present, when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    fenetre_calcul_bas.m1.Text = nombrechiffre & " x"
                    fenetre_calcul_bas.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre_calcul_bas.m3.Text = nombrechiffre & " x"
                        fenetre_calcul_bas.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre_calcul_bas.m5.Text = nombrechiffre & " x"
                        fenetre_calcul_bas.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement attached and nothing exited early, so the drop simply returns the tile to
        ' triangle50_1's position. Its Enabled state was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_4.Top = triangle50_1.Top
            triangle50_4.Left = triangle50_1.Left

        End If
        ' At most one of the three flags can be 1, since each later placement runs only when the
        ' earlier ones are 0. So the counter rises by exactly one per accepted drop and is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
