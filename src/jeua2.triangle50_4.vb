' Handles the release of a draggable number tile in Panel1: a right click swaps it for another
' tile, and a left release tries to lock it beside an already placed tile whose side has an
' accepted couleur value. Three placements are tried in turn, each only if the earlier ones locked
' nothing: 30 pixels to the right of a placed odd-suffixed tile, 30 pixels to its left, then 53
' pixels below it, each within a 10-pixel snap tolerance. After a lock, exact-position scans look
' for up to two more touching sides. An overlap scan over even-suffixed tiles can undo the move,
' and a calculseul form then shows one operand pair per matched side, with the sign taken from
' operation. The handler sets couleur1 or chiffre just before calling couleur_triangle or
' chiffrage and reads couleur or chiffred, chiffreg and chiffreb right after, so that order must
' be kept. A tile that locks nowhere goes back to triangle50_1's position, and each lock adds one
' to the on-screen counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle50_4. The left and right buttons arrive as
    ''' e.button values 1 and 2; any other value skips both branches and still runs the drop checks
    ''' below.
    ''' </summary>
    Private Sub triangle50_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_4.MouseUpEvent
        ' At most one of these forms is created per release, because the second and third
        ' placements run only when the earlier ones locked nothing.
        Dim frm2, frm3, frm4 As calculseul
        ' A right click swaps this tile for triangle50_5. BringToFront keeps the new tile drawn
        ' over its neighbours in Panel1. The drop checks below do not run for triangle50_4.
        If e.button = 2 Then
            triangle50_4.Visible = False
            triangle50_5.Visible = True
            triangle50_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown; the drop checks below run whatever its value.
            _mouseDown = False
        End If


        ' trg1, trg2 and trg3 record which placement locked the tile, and the trd and trh flags
        ' record which extra sides matched after it. All start at 0 so that only matches found in
        ' this release count.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers on this tile's sides. The form blocks show that chiffre1g is
        ' paired with a neighbour on its left, chiffre1d with one on its right and chiffre1h with
        ' one above it.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5

        'collision triangle du bas avec triangle du haut 
        For a = 1 To 61
            ' Only suffixes 1, 3 and 5 are scanned here, over tile numbers 1 to 61. triangle50_4
            ' itself has an even suffix, so it can never match itself in this scan.
            For b = 1 To 5 Step 2
                ' Builds the candidate name; for example a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' The whole panel is walked once for each of the 183 candidate names, and a name
                ' with no control simply finds no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile is one already locked in place. The drop must also be
                        ' high enough: with socle1.Top = 400 and triangle1_1.Height = 50, the
                        ' tile's Top must be below 350, so releases over the lower strip are
                        ' ignored by this scan.
                        If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                            'numéro du triangle
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" '"triangle1_1"
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle", so
                            ' "triangle12_3" yields couleur1 = "coul12_3d". couleur_triangle is
                            ' called with that name in place, and the test below reads couleur
                            ' afterwards.
                            couleur_triangle()
                            'on regarde si le petit triangle est proche de la position de recolage du triangle du haut
                            If triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And (triangle50_4.Left - (ctrl.Left + 30) <= 10 And triangle50_4.Left - (ctrl.Left + 30) >= -10) Then
                                'CASE de droite collé?
                                If couleur = 3 Or couleur = 4 Then
                                    ' Reached only when the drop is within 10 pixels of the slot
                                    ' just right of the placed tile. For example, ctrl at Left
                                    ' 100, Top 200 and a drop at Left 135, Top 195 give offsets 5
                                    ' and -5. Only couleur 3 or 4 is accepted here; chiffrage gets
                                    ' the same coul name, and chiffred is read straight after.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later neighbour and
                                    ' overlap scans compare positions with plain equality instead
                                    ' of a tolerance.
                                    triangle50_4.Top = ctrl.Top
                                    triangle50_4.Left = ctrl.Left + 30
                                    ' Disabling locks the tile in place. Because its own suffix 4
                                    ' falls in the overlap scan's range, that scan has to exclude
                                    ' triangle50_4 by name.
                                    triangle50_4.Enabled = False
                                    ' The loops keep running after a lock, so a later placed tile
                                    ' with an accepted slot within 10 pixels of the new position
                                    ' would replace this snap and its number.
                                    trg1 = 1
                                Else
                                    ' A drop in the snap zone of a placed tile whose couleur is
                                    ' not accepted sends the tile back to triangle50_1's position
                                    ' and ends the handler. No form opens and the counter is
                                    ' unchanged; Enabled is left as it was, since no lock happened
                                    ' yet.
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Further sides are looked for only after a lock, because the tests rely on the exact
        ' snapped position.
        If trg1 = 1 Then
            'CASE de gauche décollée?
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                'numéro du triangle
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" '"triangle1_1"
                                ' The right-hand neighbour's side is read with the "g" suffix, for
                                ' example "coul12_3g". couleur_triangle runs for every placed odd
                                ' tile, before the position test.
                                couleur_triangle()
                                ' This needs an exact match: the neighbour's Left is 30 more than
                                ' this tile's and the Tops are equal. For example, a tile at Left
                                ' 130 needs a neighbour at Left 160.
                                If triangle50_4.Left + 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted on this side. chiffre3g
                                    ' is later paired with chiffre1d.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'chiffre gauche décollé non reconnu
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        ' Re-enabling undoes the lock set during the snap. trg1
                                        ' stays 1, but Exit Sub means no form opens and the
                                        ' counter is not touched.
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This runs under the same condition as the previous block, so the side above is checked
        ' whether or not the right side matched.
        If trg1 = 1 Then
            'CASE haute décollée?
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                'numéro du triangle
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The tile above must sit exactly 53 pixels higher at the same
                                ' Left; for example, a tile at Top 200 needs a placed tile at Top
                                ' 147. Its side is read with the "b" suffix.
                                If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                    ' Only couleur 1 or 4 is accepted for this side, and chiffre4b
                                    ' is then paired with chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        ' As in the previous block, this rejection comes after the
                                        ' snap, so the lock is undone before leaving.
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' This overlap guard covers the even-suffixed tiles 2, 4 and 6: if any locked one sits at
        ' exactly this tile's position, the drop is undone. It runs whether or not a lock
        ' happened, but only an exact position match triggers it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And ctrl4.Name <> "triangle50_4" Then
                                ' The tile is unlocked and returned to triangle50_1's position.
                                ' Leaving here means no form opens, even if sides had already
                                ' matched.
                                triangle50_4.Enabled = True
                                triangle50_4.Top = triangle50_1.Top
                                triangle50_4.Left = triangle50_1.Left
                                triangle50_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A calculseul form is opened only after a lock from the first placement. Its first row
        ' pairs the anchor's chiffre2d with this tile's chiffre1g.
        If trg1 = 1 Then
            frm2 = New calculseul
            ' Show is non-modal, so the fields below are filled on the already visible form while
            ' the handler carries on.
            frm2.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's fields as calculseul created them.
            If operation = 1 Then

                frm2.chiffre1.Text = chiffre2d
                frm2.chiffre2.Text = chiffre1g
                frm2.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger number goes first; for example, chiffre2d = 3 and chiffre1g =
                ' 6 give "6 - 3". On a tie the Else branch puts chiffre1g first, which shows the
                ' same value.
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. 2 * Rnd() lies in [0, 2), so Int of
                ' that plus 1 gives 1 or 2 with about even odds, and this picks which number is
                ' shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first; for example, 2 and 6 give "6 : 2".
                If chiffre2d > chiffre1g Then
                    frm2.chiffre1.Text = chiffre2d
                    frm2.chiffre2.Text = chiffre1g
                Else
                    frm2.chiffre1.Text = chiffre1g
                    frm2.chiffre2.Text = chiffre2d
                End If
                frm2.signe1.Text = ":"
            End If
            ' The second row is filled only if the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre3.Text = chiffre3g
                    frm2.chiffre4.Text = chiffre1d
                    frm2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm2.chiffre3.Text = chiffre3g
                        frm2.chiffre4.Text = chiffre1d
                    Else
                        frm2.chiffre3.Text = chiffre1d
                        frm2.chiffre4.Text = chiffre3g
                    End If
                    frm2.signe2.Text = ":"
                End If
            End If
            ' The third row uses the tile above, pairing chiffre4b with chiffre1h under the same
            ' sign and ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm2.chiffre5.Text = chiffre4b
                    frm2.chiffre6.Text = chiffre1h
                    frm2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        frm2.chiffre5.Text = chiffre4b
                        frm2.chiffre6.Text = chiffre1h
                    Else
                        frm2.chiffre5.Text = chiffre1h
                        frm2.chiffre6.Text = chiffre4b
                    End If
                    frm2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm2.chiffre5.Text = chiffre4b
                        frm2.chiffre6.Text = chiffre1h
                    Else
                        frm2.chiffre5.Text = chiffre1h
                        frm2.chiffre6.Text = chiffre4b
                    End If
                    frm2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        frm2.chiffre5.Text = chiffre4b
                        frm2.chiffre6.Text = chiffre1h
                    Else
                        frm2.chiffre5.Text = chiffre1h
                        frm2.chiffre6.Text = chiffre4b
                    End If
                    frm2.signe3.Text = ":"
                End If
            End If

            ' A row with no matched side shows "/" in both number boxes and in its resultat box,
            ' and that resultat box is disabled.
            If trd1 = 0 Then
                frm2.chiffre3.Text = "/"
                frm2.chiffre4.Text = "/"
                frm2.resultat2.Text = "/"
                frm2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm2.chiffre5.Text = "/"
                frm2.chiffre6.Text = "/"
                frm2.resultat3.Text = "/"
                frm2.resultat3.Enabled = False
            End If
            ' When neither extra row matched, the total box is blanked and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then
                frm2.total.Text = "/"
                frm2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets a prefix of nombrechiffre followed
            ' by " x" on both numbers; for example, nombrechiffre 3 gives "3 x". Rows left at "/"
            ' get no prefix.
            If chiffremultiple = 1 Then
                frm2.m1.Text = nombrechiffre & " x"
                frm2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm2.m3.Text = nombrechiffre & " x"
                    frm2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frm2.m5.Text = nombrechiffre & " x"
                    frm2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second placement runs only when the first locked nothing. It tests the slot 30
        ' pixels left of each placed odd tile and reads that tile's "g" side.
        If trg1 = 0 Then
            'collision triangle du bas avec triangle du haut (bouton gauche) 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                                'numéro du triangle
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" '"triangle1_1"
                                ' The same height limit against socle1 applies as in the first
                                ' placement.
                                couleur_triangle()
                                'on regarde si le petit triangle est proche de la position de recolage du triangle du haut
                                If triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And triangle50_4.Left - (ctrl.Left - 30) <= 10 And triangle50_4.Left - (ctrl.Left - 30) >= -10 Then
                                    'CASE de droite collé?
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        ' The snap zone is within 10 pixels of (ctrl.Left - 30,
                                        ' ctrl.Top); for example, ctrl at Left 100 accepts Lefts
                                        ' 60 to 80. Any couleur from 1 to 4 is accepted, and
                                        ' chiffreg is read after chiffrage.
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle50_4.Top = ctrl.Top
                                        ' The tile snaps exactly 30 pixels left of its anchor, so
                                        ' the exact scans below can line up.
                                        triangle50_4.Left = ctrl.Left - 30
                                        triangle50_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here and is not cleared anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' This rejection comes before any lock, so the tile
                                        ' returns home without touching Enabled, and the handler
                                        ' ends.
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' With the tile now left of its anchor, the next side sought is a placed tile exactly
            ' 30 pixels further left. It is read with the "d" suffix, and only couleur 3 or 4 is
            ' accepted.
            If trg2 = 1 Then
                'CASE de gauche décollée?
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'numéro du triangle
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" '"triangle1_1"
                                    couleur_triangle()
                                    ' For example, a tile at Left 70 needs a neighbour at Left 40
                                    ' with the same Top.
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'chiffre gauche décollé non reconnu
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            ' The rejection undoes the snap's lock before leaving,
                                            ' so no form opens and the counter stays unchanged.
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' The side above must be exactly 53 pixels higher at the same Left. It uses the "b"
            ' suffix, accepts couleur 1 or 4 and stores into chiffre4b, as in the first placement.
            If trg2 = 1 Then
                'CASE haute décollée?
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'numéro du triangle
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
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
                        Next ctrl3
                    Next g
                Next f
            End If

            ' This is the same overlap guard as before. It sits inside the trg1 = 0 branch, so it
            ' runs a second time only when the first placement locked nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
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
                    Next ctrl4
                Next i
            Next h

            ' In this form, the left-side anchor's chiffre2g pairs with chiffre1d, the far-left
            ' neighbour's chiffre3d with chiffre1g, and the tile above's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                frm3 = New calculseul
                frm3.Show()
                If operation = 1 Then

                    frm3.chiffre1.Text = chiffre2g
                    frm3.chiffre2.Text = chiffre1d
                    frm3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The same larger-first rule applies; for example, chiffre2g = 4 and chiffre1d
                    ' = 2 give "4 - 2".
                    If chiffre2g > chiffre1d Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh random draw decides the order for this row alone, so each row of a
                    ' product can come out in a different order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm3.chiffre1.Text = chiffre2g
                        frm3.chiffre2.Text = chiffre1d
                    Else
                        frm3.chiffre1.Text = chiffre1d
                        frm3.chiffre2.Text = chiffre2g
                    End If
                    frm3.signe1.Text = ":"
                End If
                ' The second row appears only if the far-left neighbour matched. trd2 and trh2 are
                ' independent, so any mix of extra rows can appear.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = ":"
                    End If
                End If
                ' The third row uses chiffre4b from the tile above against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frm3.chiffre5.Text = chiffre4b
                        frm3.chiffre6.Text = chiffre1h
                        frm3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            frm3.chiffre5.Text = chiffre4b
                            frm3.chiffre6.Text = chiffre1h
                        Else
                            frm3.chiffre5.Text = chiffre1h
                            frm3.chiffre6.Text = chiffre4b
                        End If
                        frm3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm3.chiffre5.Text = chiffre4b
                            frm3.chiffre6.Text = chiffre1h
                        Else
                            frm3.chiffre5.Text = chiffre1h
                            frm3.chiffre6.Text = chiffre4b
                        End If
                        frm3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            frm3.chiffre5.Text = chiffre4b
                            frm3.chiffre6.Text = chiffre1h
                        Else
                            frm3.chiffre5.Text = chiffre1h
                            frm3.chiffre6.Text = chiffre4b
                        End If
                        frm3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows, and the total when both extras are missing, are blanked with "/"
                ' exactly as in the first placement's form.
                If trd2 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If
                ' The prefix rule is the same as before, applied only to the rows this placement
                ' filled.
                If chiffremultiple = 1 Then
                    frm3.m1.Text = nombrechiffre & " x"
                    frm3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm3.m3.Text = nombrechiffre & " x"
                        frm3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frm3.m5.Text = nombrechiffre & " x"
                        frm3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The third placement runs only when neither side placement locked. It tests the slot
        ' directly below each placed odd tile, 53 pixels lower at the same Left, and reads that
        ' tile's "b" side.
        If trg1 = 0 And trg2 = 0 Then
            'collision triangle du bas avec triangle du haut (bouton gauche) 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The height limit against socle1 still applies to the release
                            ' position.
                            If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                                'numéro du triangle
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b" '"triangle1_1"
                                couleur_triangle()
                                'on regarde si le petit triangle est proche de la position de recolage du triangle du haut
                                If triangle50_4.Top - ctrl.Top - 53 <= 10 And triangle50_4.Top - ctrl.Top - 53 >= -10 And (triangle50_4.Left - ctrl.Left <= 10 And triangle50_4.Left - ctrl.Left >= -10) Then
                                    'CASE de droite collé?
                                    If couleur = 1 Or couleur = 4 Then
                                        ' The zone is within 10 pixels of (ctrl.Left, ctrl.Top +
                                        ' 53); for example, ctrl at Top 100 accepts Tops 143 to
                                        ' 163. Only couleur 1 or 4 is accepted, and chiffreb is
                                        ' read after chiffrage.
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The tile snaps to exactly 53 pixels under its anchor, so
                                        ' the exact left and right scans can line up.
                                        triangle50_4.Top = ctrl.Top + 53
                                        triangle50_4.Left = ctrl.Left
                                        triangle50_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' This rejection comes before any lock, so the tile
                                        ' returns home and the handler ends.
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The left neighbour must be a placed tile exactly 30 pixels to the left at the same
            ' Top. It is read with "d", accepts couleur 3 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                'CASE de gauche décollée?
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'numéro du triangle
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" '"triangle1_1"
                                    couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'chiffre gauche décollé non reconnu
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This block checks the right-hand side: a placed tile exactly 30 pixels to the right
            ' at the same Top. It is read with "g", accepts any couleur from 1 to 4, and the
            ' number goes to chiffre4g.
            If trg3 = 1 Then
                'CASE haute décollée?
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'numéro du triangle
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' For example, a tile snapped to Left 100 needs a placed tile
                                    ' at Left 130.
                                    If triangle50_4.Left + 30 = ctrl3.Left And triangle50_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'chiffre gauche décollé non reconnu
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            ' Re-enabling undoes the lock from the snap before
                                            ' leaving.
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap guard runs a third time, and only when neither earlier placement locked.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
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
                    Next ctrl4
                Next i
            Next h
            ' In this form, chiffre2b from the tile above pairs with chiffre1h, chiffre3d from the
            ' left with chiffre1g, and chiffre4g from the right with chiffre1d.
            If trg3 = 1 Then
                frm4 = New calculseul
                frm4.Show()
                If operation = 1 Then

                    frm4.chiffre1.Text = chiffre2b
                    frm4.chiffre2.Text = chiffre1h
                    frm4.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The same larger-first rule applies; for example, chiffre2b = 1 and chiffre1h
                    ' = 5 give "5 - 1".
                    If chiffre2b > chiffre1h Then
                        frm4.chiffre1.Text = chiffre2b
                        frm4.chiffre2.Text = chiffre1h
                    Else
                        frm4.chiffre1.Text = chiffre1h
                        frm4.chiffre2.Text = chiffre2b
                    End If
                    frm4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm4.chiffre1.Text = chiffre2b
                        frm4.chiffre2.Text = chiffre1h
                    Else
                        frm4.chiffre1.Text = chiffre1h
                        frm4.chiffre2.Text = chiffre2b
                    End If
                    frm4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        frm4.chiffre1.Text = chiffre2b
                        frm4.chiffre2.Text = chiffre1h
                    Else
                        frm4.chiffre1.Text = chiffre1h
                        frm4.chiffre2.Text = chiffre2b
                    End If
                    frm4.signe1.Text = ":"
                End If
                ' The second row is filled only if the left neighbour matched in this placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        frm4.chiffre3.Text = chiffre3d
                        frm4.chiffre4.Text = chiffre1g
                        frm4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm4.chiffre3.Text = chiffre3d
                            frm4.chiffre4.Text = chiffre1g
                        Else
                            frm4.chiffre3.Text = chiffre1g
                            frm4.chiffre4.Text = chiffre3d
                        End If
                        frm4.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only if the right neighbour matched; it pairs chiffre4g
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm4.chiffre5.Text = chiffre4g
                        frm4.chiffre6.Text = chiffre1d
                        frm4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            frm4.chiffre5.Text = chiffre4g
                            frm4.chiffre6.Text = chiffre1d
                        Else
                            frm4.chiffre5.Text = chiffre1d
                            frm4.chiffre6.Text = chiffre4g
                        End If
                        frm4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm4.chiffre5.Text = chiffre4g
                            frm4.chiffre6.Text = chiffre1d
                        Else
                            frm4.chiffre5.Text = chiffre1d
                            frm4.chiffre6.Text = chiffre4g
                        End If
                        frm4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            frm4.chiffre5.Text = chiffre4g
                            frm4.chiffre6.Text = chiffre1d
                        Else
                            frm4.chiffre5.Text = chiffre1d
                            frm4.chiffre6.Text = chiffre4g
                        End If
                        frm4.signe3.Text = ":"
                    End If
                End If
                ' Rows that were not filled, and the total when both are missing, get the same "/"
                ' treatment as before.
                If trd3 = 0 Then
                    frm4.chiffre3.Text = "/"
                    frm4.chiffre4.Text = "/"
                    frm4.resultat2.Text = "/"
                    frm4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm4.chiffre5.Text = "/"
                    frm4.chiffre6.Text = "/"
                    frm4.resultat3.Text = "/"
                    frm4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm4.total.Text = "/"
                    frm4.total.Enabled = False
                End If
                ' The prefix rule is the same, applied only to the rows this placement filled.
                If chiffremultiple = 1 Then
                    frm4.m1.Text = nombrechiffre & " x"
                    frm4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm4.m3.Text = nombrechiffre & " x"
                        frm4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frm4.m5.Text = nombrechiffre & " x"
                        frm4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'recollage du triangle rejeté
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement locked the tile, whether nothing matched or the drop lay in the lower
            ' strip, so it goes back to triangle50_1's position. Rejections that ended with Exit
            ' Sub have already moved it.
            triangle50_4.Top = triangle50_1.Top
            triangle50_4.Left = triangle50_1.Left
        End If

        'compteur 
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle grows by one per locked tile and is shown in compteur. The Exit Sub
            ' paths above never reach it.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
