' Handles the release of the tile triangle21_5 on Panel1 of jeua2. When the tile is dropped near
' an already placed tile and the touching sides' colour codes agree, it snaps into place and a
' calculseul window opens with the arithmetic exercises those sides produce. Three anchor searches
' are tried in order: the tile to the right of an anchor, to its left, then on top of it. Each
' search is followed by exact-offset checks for extra neighbours (30 px sideways, 53 px down) and
' by a check that the slot is free. Colour codes and side numbers pass through shared form fields
' (couleur1 to couleur via couleur_triangle, chiffre to chiffreg/chiffred/chiffreh via chiffrage),
' so each input field must be set before its call. A rejected drop sends the tile back to
' triangle21_2's position, and an accepted one raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle21_5. The tile's own side numbers are set first,
    ''' then up to three anchor searches run. A later search runs only when every earlier one found
    ''' no anchor, so at most one calculation window opens per release. Every rejection path moves
    ''' the tile to triangle21_2's Top and Left and leaves with Exit Sub, which skips both the
    ''' counter update and the window.
    ''' </summary>
    Private Sub triangle21_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_5.MouseUpEvent
        ' Button 2 (right) swaps this tile for triangle21_6 and brings that one to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle21_5.Visible = False
            triangle21_6.Visible = True
            triangle21_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release of any button other than 1 or 2 leaves
        ' _mouseDown as it was but still goes through all the placement checks below.
        If e.button = 1 Then

            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so nothing from the previous drop carries
        ' over. trg1, trg2 and trg3 mark which anchor search snapped the tile. The trd and trh
        ' flags decide whether rows 2 and 3 of the calculation window are filled or shown as "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own side numbers, keyed g, d and b. Each exercise pairs one of them with the
        ' number on the neighbour side it touches, for example 7 against chiffre2d in the first
        ' search.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 5
        ' First search: the tile as the right-hand partner of an anchor. Names triangle1_2 through
        ' triangle61_6 with suffix 2, 4 or 6 are built, 61 x 3 = 183 names, and all of
        ' Panel1.Controls is walked for each one. A name with no matching control simply finds
        ' nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled). Its Top must also be above
                        ' socle1.Top minus one tile height, taken from triangle1_1.Height. The
                        ' later neighbour checks do not apply this height condition.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle21_2" gives "21_2" and couleur1 becomes "coul21_2d". The
                            ' length 12 covers every suffix up to "61_6".
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before couleur_triangle() runs, and
                            ' couleur is only tested after it, so these three steps must stay in
                            ' this order.
                            couleur_triangle()
                            ' The target is 30 px right of the anchor at the same Top, with 10 px
                            ' of tolerance each way. Example: an anchor at Top 100, Left 200 gives
                            ' a target of (100, 230). A release at Top 106, Left 222 differs by 6
                            ' and -8 and snaps; one at Left 241 differs by 11 and does not.
                            If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left + 30) <= 10 And triangle21_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour code 4 passes on every side in this handler. Code 3
                                ' passes only for a d side, 1 only for a g side and 2 only for an
                                ' h side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre uses the same "coul" name as couleur1. chiffrage()
                                    ' fills chiffred, which is copied into chiffre2d because row 1
                                    ' of the window reads chiffre2d.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the tile on the anchor's exact grid spot,
                                    ' which the equality tests of the neighbour checks depend on.
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' searches look for in other tiles.
                                    triangle21_5.Top = ctrl.Top
                                    triangle21_5.Left = ctrl.Left + 30
                                    triangle21_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor with the wrong colour rejects the drop
                                    ' outright: the tile goes back to triangle21_2's spot, and the
                                    ' handler ends before the counter or any window.
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after a snap: looks for a placed tile exactly 30 px to the right at the same
        ' Top. Equality is used instead of a tolerance because the tile now sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is read here because its number is paired
                                ' with this tile's d number, chiffre1d, in row 2.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the tile snapped at Top 100, Left 230, only a tile
                                ' at exactly Top 100, Left 260 counts.
                                If triangle21_5.Left + 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the window, and trd1 turns that
                                        ' row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a further neighbour undoes the snap. The
                                        ' tile returns to triangle21_2's spot and is enabled
                                        ' again, because the snap had disabled it.
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check after a snap: a placed tile exactly 53 px lower with the same Left. Its h
        ' side is paired with this tile's b number, chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the tile at Top 100, Left 230, this looks for a
                                ' tile at Top 153, Left 230.
                                If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3, and trh1 turns that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A wrong colour below also undoes the snap and re-enables
                                        ' the tile.
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Slot check: a placed tile with suffix 1, 3 or 5 at exactly the same Top and Left means
        ' the spot is taken, so the tile is sent back. triangle21_5 has such a suffix and is
        ' disabled after a snap, so its own name is excluded; otherwise it would always match
        ' itself. This check also runs when no anchor was found.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                triangle21_5.Enabled = True
                                triangle21_5.Top = triangle21_2.Top
                                triangle21_5.Left = triangle21_2.Left
                                triangle21_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The window is built only when the first search anchored the tile, and each accepted drop
        ' gets a new calculseul instance. Show is modeless, so the fields are filled right after
        ' the window appears and the handler ends without waiting for the user.
        If trg1 = 1 Then
            Dim fenetrecalcul21_51 As New calculseul
            fenetrecalcul21_51.Show()
            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division shown with ":". Row 1 pairs the anchor's chiffre2d with this tile's
            ' chiffre1g. Any other operation value writes nothing into row 1.
            If operation = 1 Then
                fenetrecalcul21_51.chiffre1.Text = chiffre2d
                fenetrecalcul21_51.chiffre2.Text = chiffre1g
                fenetrecalcul21_51.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger number first. With chiffre2d = 9 the row reads 9
                    ' - 7; with 4 it reads 7 - 4. With 7 against 7 the Else branch shows the
                    ' tile's number first, which is the same value.
                    If chiffre2d > chiffre1g Then
                        fenetrecalcul21_51.chiffre1.Text = chiffre2d
                        fenetrecalcul21_51.chiffre2.Text = chiffre1g
                    Else
                        fenetrecalcul21_51.chiffre1.Text = chiffre1g
                        fenetrecalcul21_51.chiffre2.Text = chiffre2d
                    End If
                    fenetrecalcul21_51.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or
                        ' 2 with even odds. Randomize reseeds from the system timer before each
                        ' draw.
                        Randomize()  'Génerer des nombres Aléatoirement
                        mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                        ' The draw only decides which factor is shown first: mul = 1 puts the
                        ' anchor's number first, and 2 puts the tile's number first.
                        If mul = 1 Then
                            fenetrecalcul21_51.chiffre1.Text = chiffre2d
                            fenetrecalcul21_51.chiffre2.Text = chiffre1g
                        Else
                            fenetrecalcul21_51.chiffre1.Text = chiffre1g
                            fenetrecalcul21_51.chiffre2.Text = chiffre2d
                        End If
                        fenetrecalcul21_51.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division puts the larger number first, as subtraction does, so the
                            ' shown dividend is never smaller than the divisor.
                            If chiffre2d > chiffre1g Then
                                fenetrecalcul21_51.chiffre1.Text = chiffre2d
                                fenetrecalcul21_51.chiffre2.Text = chiffre1g
                            Else
                                fenetrecalcul21_51.chiffre1.Text = chiffre1g
                                fenetrecalcul21_51.chiffre2.Text = chiffre2d
                            End If
                            fenetrecalcul21_51.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this tile's chiffre1d, with the
            ' same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul21_51.chiffre3.Text = chiffre3g
                    fenetrecalcul21_51.chiffre4.Text = chiffre1d
                    fenetrecalcul21_51.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            fenetrecalcul21_51.chiffre3.Text = chiffre3g
                            fenetrecalcul21_51.chiffre4.Text = chiffre1d
                        Else
                            fenetrecalcul21_51.chiffre3.Text = chiffre1d
                            fenetrecalcul21_51.chiffre4.Text = chiffre3g
                        End If
                        fenetrecalcul21_51.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()  'Génerer des nombres Aléatoirement
                            mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                            If mul = 1 Then
                                fenetrecalcul21_51.chiffre3.Text = chiffre3g
                                fenetrecalcul21_51.chiffre4.Text = chiffre1d
                            Else
                                fenetrecalcul21_51.chiffre3.Text = chiffre1d
                                fenetrecalcul21_51.chiffre4.Text = chiffre3g
                            End If
                            fenetrecalcul21_51.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    fenetrecalcul21_51.chiffre3.Text = chiffre3g
                                    fenetrecalcul21_51.chiffre4.Text = chiffre1d
                                Else
                                    fenetrecalcul21_51.chiffre3.Text = chiffre1d
                                    fenetrecalcul21_51.chiffre4.Text = chiffre3g
                                End If
                                fenetrecalcul21_51.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with this tile's chiffre1b, again with
            ' the same operator rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul21_51.chiffre5.Text = chiffre4h
                    fenetrecalcul21_51.chiffre6.Text = chiffre1b
                    fenetrecalcul21_51.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul21_51.chiffre5.Text = chiffre4h
                            fenetrecalcul21_51.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul21_51.chiffre5.Text = chiffre1b
                            fenetrecalcul21_51.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul21_51.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()  'Génerer des nombres Aléatoirement
                            mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                            If mul = 1 Then
                                fenetrecalcul21_51.chiffre5.Text = chiffre4h
                                fenetrecalcul21_51.chiffre6.Text = chiffre1b
                            Else
                                fenetrecalcul21_51.chiffre5.Text = chiffre1b
                                fenetrecalcul21_51.chiffre6.Text = chiffre4h
                            End If
                            fenetrecalcul21_51.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    fenetrecalcul21_51.chiffre5.Text = chiffre4h
                                    fenetrecalcul21_51.chiffre6.Text = chiffre1b
                                Else
                                    fenetrecalcul21_51.chiffre5.Text = chiffre1b
                                    fenetrecalcul21_51.chiffre6.Text = chiffre4h
                                End If
                                fenetrecalcul21_51.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a neighbour shows "/" in both operand boxes and in the result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                fenetrecalcul21_51.chiffre3.Text = "/"
                fenetrecalcul21_51.chiffre4.Text = "/"
                fenetrecalcul21_51.resultat2.Text = "/"
                fenetrecalcul21_51.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetrecalcul21_51.chiffre5.Text = "/"
                fenetrecalcul21_51.chiffre6.Text = "/"
                fenetrecalcul21_51.resultat3.Text = "/"
                fenetrecalcul21_51.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. With one extra row present,
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetrecalcul21_51.total.Text = "/"
                fenetrecalcul21_51.total.Enabled = False
            End If
            ' With chiffremultiple = 1 each shown operand gets a prefix; for example,
            ' nombrechiffre = 3 gives "3 x". m1 and m2 always get it, and the other pairs only for
            ' rows that have a neighbour.
            If chiffremultiple = 1 Then
                fenetrecalcul21_51.m1.Text = nombrechiffre & " x"
                fenetrecalcul21_51.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetrecalcul21_51.m3.Text = nombrechiffre & " x"
                    fenetrecalcul21_51.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetrecalcul21_51.m5.Text = nombrechiffre & " x"
                    fenetrecalcul21_51.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second search, tried only when the first found no anchor: the tile as the left-hand
        ' partner. The anchor's g side is read, and its number is paired with this tile's d
        ' number, chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 px left of the anchor at the same Top, within
                                ' 10 px. Example: an anchor at (100, 200) gives a target of (100,
                                ' 170). A release at (95, 178) differs by -5 and 8 and snaps.
                                If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left - 30) <= 10 And triangle21_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_5.Top = ctrl.Top
                                        triangle21_5.Left = ctrl.Left - 30
                                        triangle21_5.Enabled = False
                                        ' gauche is set to 1 only by this search, and this handler
                                        ' never clears it.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Wrong colour on the anchor: the tile goes back to
                                        ' triangle21_2's spot and the handler leaves.
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Further neighbour exactly 30 px to the left at the same Top. Its d side, colour 3 or
            ' 4, gives chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undoes the snap as in the first search, including
                                            ' re-enabling the tile.
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour exactly 53 px below with the same Left. Its h side gives chiffre4h for row
            ' 3, the same field the first search uses.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupied-slot check as after the first search, with the tile's own name
            ' excluded for the same reason.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g and row 3 pairs chiffre4h with chiffre1b. The operator rules match the
            ' first window.
            If trg2 = 1 Then
                Dim fenetrecalcul21_52 As New calculseul
                fenetrecalcul21_52.Show()
                If operation = 1 Then
                    fenetrecalcul21_52.chiffre1.Text = chiffre2g
                    fenetrecalcul21_52.chiffre2.Text = chiffre1d
                    fenetrecalcul21_52.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2g = 1 against chiffre1d = 2 shows 2 - 1.
                        If chiffre2g > chiffre1d Then
                            fenetrecalcul21_52.chiffre1.Text = chiffre2g
                            fenetrecalcul21_52.chiffre2.Text = chiffre1d
                        Else
                            fenetrecalcul21_52.chiffre1.Text = chiffre1d
                            fenetrecalcul21_52.chiffre2.Text = chiffre2g
                        End If
                        fenetrecalcul21_52.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()  'Génerer des nombres Aléatoirement
                            mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                            If mul = 1 Then
                                fenetrecalcul21_52.chiffre1.Text = chiffre2g
                                fenetrecalcul21_52.chiffre2.Text = chiffre1d
                            Else
                                fenetrecalcul21_52.chiffre1.Text = chiffre1d
                                fenetrecalcul21_52.chiffre2.Text = chiffre2g
                            End If
                            fenetrecalcul21_52.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    fenetrecalcul21_52.chiffre1.Text = chiffre2g
                                    fenetrecalcul21_52.chiffre2.Text = chiffre1d
                                Else
                                    fenetrecalcul21_52.chiffre1.Text = chiffre1d
                                    fenetrecalcul21_52.chiffre2.Text = chiffre2g
                                End If
                                fenetrecalcul21_52.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only when a left neighbour was found; its chiffre3d is set
                ' against the tile's left number 7.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul21_52.chiffre3.Text = chiffre3d
                        fenetrecalcul21_52.chiffre4.Text = chiffre1g
                        fenetrecalcul21_52.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fenetrecalcul21_52.chiffre3.Text = chiffre3d
                                fenetrecalcul21_52.chiffre4.Text = chiffre1g
                            Else
                                fenetrecalcul21_52.chiffre3.Text = chiffre1g
                                fenetrecalcul21_52.chiffre4.Text = chiffre3d
                            End If
                            fenetrecalcul21_52.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()  'Génerer des nombres Aléatoirement
                                mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                                If mul = 1 Then
                                    fenetrecalcul21_52.chiffre3.Text = chiffre3d
                                    fenetrecalcul21_52.chiffre4.Text = chiffre1g
                                Else
                                    fenetrecalcul21_52.chiffre3.Text = chiffre1g
                                    fenetrecalcul21_52.chiffre4.Text = chiffre3d
                                End If
                                fenetrecalcul21_52.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        fenetrecalcul21_52.chiffre3.Text = chiffre3d
                                        fenetrecalcul21_52.chiffre4.Text = chiffre1g
                                    Else
                                        fenetrecalcul21_52.chiffre3.Text = chiffre1g
                                        fenetrecalcul21_52.chiffre4.Text = chiffre3d
                                    End If
                                    fenetrecalcul21_52.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 reads chiffre4h as set by this search's lower-neighbour check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul21_52.chiffre5.Text = chiffre4h
                        fenetrecalcul21_52.chiffre6.Text = chiffre1b
                        fenetrecalcul21_52.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                fenetrecalcul21_52.chiffre5.Text = chiffre4h
                                fenetrecalcul21_52.chiffre6.Text = chiffre1b
                            Else
                                fenetrecalcul21_52.chiffre5.Text = chiffre1b
                                fenetrecalcul21_52.chiffre6.Text = chiffre4h
                            End If
                            fenetrecalcul21_52.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()  'Génerer des nombres Aléatoirement
                                mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                                If mul = 1 Then
                                    fenetrecalcul21_52.chiffre5.Text = chiffre4h
                                    fenetrecalcul21_52.chiffre6.Text = chiffre1b
                                Else
                                    fenetrecalcul21_52.chiffre5.Text = chiffre1b
                                    fenetrecalcul21_52.chiffre6.Text = chiffre4h
                                End If
                                fenetrecalcul21_52.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        fenetrecalcul21_52.chiffre5.Text = chiffre4h
                                        fenetrecalcul21_52.chiffre6.Text = chiffre1b
                                    Else
                                        fenetrecalcul21_52.chiffre5.Text = chiffre1b
                                        fenetrecalcul21_52.chiffre6.Text = chiffre4h
                                    End If
                                    fenetrecalcul21_52.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows get the same "/" placeholders and disabled result boxes as in the
                ' first window.
                If trd2 = 0 Then
                    fenetrecalcul21_52.chiffre3.Text = "/"
                    fenetrecalcul21_52.chiffre4.Text = "/"
                    fenetrecalcul21_52.resultat2.Text = "/"
                    fenetrecalcul21_52.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetrecalcul21_52.chiffre5.Text = "/"
                    fenetrecalcul21_52.chiffre6.Text = "/"
                    fenetrecalcul21_52.resultat3.Text = "/"
                    fenetrecalcul21_52.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetrecalcul21_52.total.Text = "/"
                    fenetrecalcul21_52.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetrecalcul21_52.m1.Text = nombrechiffre & " x"
                    fenetrecalcul21_52.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetrecalcul21_52.m3.Text = nombrechiffre & " x"
                        fenetrecalcul21_52.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetrecalcul21_52.m5.Text = nombrechiffre & " x"
                        fenetrecalcul21_52.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third search, only when neither side search anchored: the tile sits on top of an anchor.
        ' The anchor's h side is read and paired with this tile's b number, chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test keeps tile.Top - anchor.Top + 53 within 10 px, so the
                                ' target Top is anchor.Top - 53 at the anchor's Left. Example: an
                                ' anchor at Top 200 gives a target of 147, and any release Top
                                ' from 137 to 157 snaps.
                                If triangle21_5.Top - ctrl.Top + 53 <= 10 And triangle21_5.Top - ctrl.Top + 53 >= -10 And triangle21_5.Left - ctrl.Left <= 10 And triangle21_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps 53 px above the anchor, which is the same vertical
                                        ' step the lower-neighbour checks use.
                                        triangle21_5.Top = ctrl.Top - 53
                                        triangle21_5.Left = ctrl.Left
                                        triangle21_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour exactly 30 px to the left at the same Top. Its d side, colour 3 or 4,
            ' gives chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour exactly 30 px to the right at the same Top. Its g side, colour 1 or
            ' 4, stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_5.Left + 30 = ctrl3.Left And triangle21_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A wrong colour on either side neighbour undoes the
                                            ' snap and re-enables the tile.
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupied-slot check for the third search, as in the other two.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this window pairs the lower anchor's chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim fenetrecalcul21_53 As New calculseul
                fenetrecalcul21_53.Show()
                If operation = 1 Then
                    fenetrecalcul21_53.chiffre1.Text = chiffre2h
                    fenetrecalcul21_53.chiffre2.Text = chiffre1b
                    fenetrecalcul21_53.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            fenetrecalcul21_53.chiffre1.Text = chiffre2h
                            fenetrecalcul21_53.chiffre2.Text = chiffre1b
                        Else
                            fenetrecalcul21_53.chiffre1.Text = chiffre1b
                            fenetrecalcul21_53.chiffre2.Text = chiffre2h
                        End If
                        fenetrecalcul21_53.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()  'Génerer des nombres Aléatoirement
                            mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                            If mul = 1 Then
                                fenetrecalcul21_53.chiffre1.Text = chiffre2h
                                fenetrecalcul21_53.chiffre2.Text = chiffre1b
                            Else
                                fenetrecalcul21_53.chiffre1.Text = chiffre1b
                                fenetrecalcul21_53.chiffre2.Text = chiffre2h
                            End If
                            fenetrecalcul21_53.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    fenetrecalcul21_53.chiffre1.Text = chiffre2h
                                    fenetrecalcul21_53.chiffre2.Text = chiffre1b
                                Else
                                    fenetrecalcul21_53.chiffre1.Text = chiffre1b
                                    fenetrecalcul21_53.chiffre2.Text = chiffre2h
                                End If
                                fenetrecalcul21_53.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs chiffre3d with this tile's chiffre1g under the same operator rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul21_53.chiffre3.Text = chiffre3d
                        fenetrecalcul21_53.chiffre4.Text = chiffre1g
                        fenetrecalcul21_53.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fenetrecalcul21_53.chiffre3.Text = chiffre3d
                                fenetrecalcul21_53.chiffre4.Text = chiffre1g
                            Else
                                fenetrecalcul21_53.chiffre3.Text = chiffre1g
                                fenetrecalcul21_53.chiffre4.Text = chiffre3d
                            End If
                            fenetrecalcul21_53.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()  'Génerer des nombres Aléatoirement
                                mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                                If mul = 1 Then
                                    fenetrecalcul21_53.chiffre3.Text = chiffre3d
                                    fenetrecalcul21_53.chiffre4.Text = chiffre1g
                                Else
                                    fenetrecalcul21_53.chiffre3.Text = chiffre1g
                                    fenetrecalcul21_53.chiffre4.Text = chiffre3d
                                End If
                                fenetrecalcul21_53.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        fenetrecalcul21_53.chiffre3.Text = chiffre3d
                                        fenetrecalcul21_53.chiffre4.Text = chiffre1g
                                    Else
                                        fenetrecalcul21_53.chiffre3.Text = chiffre1g
                                        fenetrecalcul21_53.chiffre4.Text = chiffre3d
                                    End If
                                    fenetrecalcul21_53.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul21_53.chiffre5.Text = chiffre4h
                        fenetrecalcul21_53.chiffre6.Text = chiffre1b
                        fenetrecalcul21_53.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                fenetrecalcul21_53.chiffre5.Text = chiffre4h
                                fenetrecalcul21_53.chiffre6.Text = chiffre1b
                            Else
                                fenetrecalcul21_53.chiffre5.Text = chiffre1b
                                fenetrecalcul21_53.chiffre6.Text = chiffre4h
                            End If
                            fenetrecalcul21_53.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()  'Génerer des nombres Aléatoirement
                                mul = Int((2 * Rnd()) + 1)  'Génerer des nombres Aléatoirement
                                If mul = 1 Then
                                    fenetrecalcul21_53.chiffre5.Text = chiffre4h
                                    fenetrecalcul21_53.chiffre6.Text = chiffre1b
                                Else
                                    fenetrecalcul21_53.chiffre5.Text = chiffre1b
                                    fenetrecalcul21_53.chiffre6.Text = chiffre4h
                                End If
                                fenetrecalcul21_53.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        fenetrecalcul21_53.chiffre5.Text = chiffre4h
                                        fenetrecalcul21_53.chiffre6.Text = chiffre1b
                                    Else
                                        fenetrecalcul21_53.chiffre5.Text = chiffre1b
                                        fenetrecalcul21_53.chiffre6.Text = chiffre4h
                                    End If
                                    fenetrecalcul21_53.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a flagged neighbour get the "/" placeholders, as in the other
                ' windows.
                If trd3 = 0 Then
                    fenetrecalcul21_53.chiffre3.Text = "/"
                    fenetrecalcul21_53.chiffre4.Text = "/"
                    fenetrecalcul21_53.resultat2.Text = "/"
                    fenetrecalcul21_53.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetrecalcul21_53.chiffre5.Text = "/"
                    fenetrecalcul21_53.chiffre6.Text = "/"
                    fenetrecalcul21_53.resultat3.Text = "/"
                    fenetrecalcul21_53.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetrecalcul21_53.total.Text = "/"
                    fenetrecalcul21_53.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetrecalcul21_53.m1.Text = nombrechiffre & " x"
                    fenetrecalcul21_53.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetrecalcul21_53.m3.Text = nombrechiffre & " x"
                        fenetrecalcul21_53.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetrecalcul21_53.m5.Text = nombrechiffre & " x"
                        fenetrecalcul21_53.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Counts one per accepted drop, however many neighbours matched, and compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was close enough, so the tile returns to triangle21_2's spot. It was never
        ' disabled on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_5.Top = triangle21_2.Top
            triangle21_5.Left = triangle21_2.Left
        End If
    End Sub

End Class
