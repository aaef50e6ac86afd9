' Handles a mouse release on triangle5_1. It tries to snap the piece beside a placed piece on
' Panel1, checks the colour of each touching side, and opens a calculseul window built from the
' numbers on those sides. Three placements are tried in turn: right of a neighbour, left of one,
' then on top of one, each only when the earlier ones found nothing. Once anchored, the code looks
' for up to two more neighbours, then rejects the drop if an odd-suffixed placed piece already
' holds that spot. A rejection returns the piece to triangle5_2's location and exits; a success
' adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs each time a button is released over triangle5_1. The tests below treat e.button 2 as
    ''' the right button and 1 as the left. Any other value skips both branches and still runs every
    ''' placement check.
    ''' </summary>
    Private Sub triangle5_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_1.MouseUpEvent
        ' The right button hides this piece and brings triangle5_2 to the front. The placement
        ' checks below do not run afterwards.
        If (e.button = 2) Then
            triangle5_1.Visible = False
            triangle5_2.Visible = True
            triangle5_2.BringToFront()
            Exit Sub
        End If

        If (e.button = 1) Then
            ' _mouseDown is cleared only for the left button, and before any placement check, so a
            ' drop that is rejected further down still ends the drag state.
            _mouseDown = False
        End If

        ' The nine flags are cleared on every release. trg1, trg2 and trg3 record which
        ' first-position placement succeeded; trd* and trh* record whether a second and third
        ' neighbour matched for that placement. They decide which window rows are filled and
        ' whether the counter moves, so values from an earlier drop must not survive.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the numbers on this piece's own sides. The window rows below pair g with a
        ' neighbour's d number, d with a neighbour's g number, and b with a neighbour's h number.
        chiffre1g = 8 : chiffre1d = 6 : chiffre1b = 7

        ' vérification des triangles 1ere position
        ' triangle gauche
        For a = 1 To 61
            ' Only names with a number from 1 to 61 and a suffix of 2, 4 or 6 are tried as
            ' anchors. Each name is matched by scanning all of Panel1.Controls, so one pass makes
            ' 183 scans of the panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' In this handler a successful snap disables the piece, and the searches
                        ' use Enabled = False in the same way to find placed pieces. The Top test
                        ' keeps only pieces whose Top is more than one triangle1_1 height above
                        ' socle1's Top.
                        If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d". The trailing letter selects which
                            ' side of the neighbour is looked up.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' couleur1 is written just before couleur_triangle is called, and
                            ' couleur is read just after it, so these steps must stay in this
                            ' order.
                            couleur_triangle()
                            ' This piece must lie within 10 pixels of the spot 30 pixels right of
                            ' the neighbour, at the same Top. Example: neighbour at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200
                            ' = -5. Both are inside ±10, so the piece snaps to Left 130, Top 200.
                            If (triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left + 30) <= 10 And triangle5_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' For a neighbour's d side only couleur 2 or 4 is accepted. A
                                ' piece in range with any other colour rejects the whole drop,
                                ' even if another candidate might have matched.
                                If (couleur = 2 Or couleur = 4) Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' Same pattern as the colour lookup: chiffre is set first, and
                                    ' chiffred is read once chiffrage returns.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters. The neighbour
                                    ' searches below compare with = at fixed offsets of 30 and 53
                                    ' pixels, so they can only match once the piece is aligned
                                    ' here.
                                    triangle5_1.Top = ctrl.Top
                                    triangle5_1.Left = ctrl.Left + 30
                                    ' The loop does not stop after a match. A later candidate in
                                    ' range can re-snap the piece and overwrite chiffre2d, or
                                    ' reject the drop if its colour does not fit.
                                    triangle5_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle5_2's location.
                                    ' No window opens and compteurtriangle is left unchanged.
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' si les triangles sont identiques sur la gauche

        If (trg1 = 1) Then
            ' triangle du bas de droite
            For c = 1 To 61
                ' Looks for a placed piece exactly 30 pixels right of this one, on the same Top.
                ' Unlike the anchor search there is no ±10 tolerance and no limit relative to
                ' socle1.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                ' The letter "g" reads the neighbour's left side, which touches
                                ' this piece's d side.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If (triangle5_1.Left + 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top) Then
                                    ' A g side accepts couleur 3 or 4, a d side 2 or 4, and an h
                                    ' side 1 or 4, so 4 is accepted on every side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 makes the window fill its second row from
                                        ' chiffre3g.
                                        trd1 = 1
                                    Else
                                        ' The anchor search already disabled the piece when it
                                        ' snapped. It is re-enabled here so it does not match the
                                        ' Enabled = False tests used to find placed pieces.
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' triangle du bas de gauche
        If (trg1 = 1) Then
            ' Looks for a placed piece exactly 53 pixels lower, at the same Left. Its h side
            ' touches this piece's b side.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                If (triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left) Then
                                    ' Only couleur 1 or 4 is accepted for an h side. Any other
                                    ' colour at that spot undoes the whole drop, including the
                                    ' anchor snap made above.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' triangles d'origine
        For h = 1 To 61
            ' Suffixes 1, 3 and 5 form the other set of names. A disabled one at exactly this
            ' piece's Top and Left means the spot is already taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' triangle5_1 itself has suffix 1 and is disabled after a snap.
                            ' Without the name test it would always match itself, and every
                            ' successful drop would be undone.
                            If (triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1") Then
                                ' This check runs after the neighbour flags and numbers are set.
                                ' An occupied spot therefore exits before any window opens or the
                                ' counter moves, but the chiffre fields keep the values just
                                ' written.
                                triangle5_1.Enabled = True
                                triangle5_1.Top = triangle5_2.Top
                                triangle5_1.Left = triangle5_2.Left
                                triangle5_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' affichage de la 1ere position sur la gauche
        ' triangle d'origine
        If (trg1 = 1) Then
            ' Each successful drop opens a new calculseul window. Windows from earlier drops are
            ' not closed here.
            Dim fenetre As New calculseul
            fenetre.Show()
            ' triangle pivot bas droite
            If operation = 1 Then
                ' The first row pairs the left neighbour's d number with this piece's g number, 8.
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' For subtraction the larger number is written first. Example: chiffre2d = 5 gives
                ' 8 - 5, and chiffre2d = 9 gives 9 - 8. With equal numbers the Else branch puts
                ' chiffre1g first, which reads the same.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2 * Rnd() + 1) is always 1 or 2. For example, Rnd = 0.73
                ' gives Int(2.46) = 2, which writes this piece's number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If (mul = 1) Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If
            ' triangle pivot bas gauche
            If (trd1 = 1) Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If (mul = 1) Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If
            ' triangle pivot haut gauche

            If (trh1 = 1) Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If (mul = 1) Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour show "/" and their result boxes are disabled, so no
            ' answer can be typed for them.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving a single
            ' operation. With one extra row the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' multiplication

            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' affichage de la 1ere position sur la droite
        ' triangle d'origine

        If (trg1 = 0) Then
            ' triangle pivot bas droite

            For a = 1 To 61
                ' The mirror search runs only when no anchor was found to the left. It tries the
                ' same candidate names against a spot on the other side of each neighbour.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the neighbour, so this
                                ' piece sits to its left and the neighbour's g side touches this
                                ' piece's d side. Example: neighbour at Left 100 and a drop at
                                ' Left 75 give 75 - 70 = 5, so the piece snaps to Left 70.
                                If (triangle5_1.Top - ctrl.Top <= 10 And triangle5_1.Top - ctrl.Top >= -10 And triangle5_1.Left - (ctrl.Left - 30) <= 10 And triangle5_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The neighbour's g side accepts couleur 3 or 4, as in the
                                    ' second search of the first block.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_1.Top = ctrl.Top
                                        triangle5_1.Left = ctrl.Left - 30
                                        triangle5_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this block, and this handler never
                                        ' clears it, so it stays 1 after later drops.
                                        gauche = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' triangle du bas de droite
            If trg2 = 1 Then
                ' With the piece now left of its anchor, this search looks a further 30 pixels
                ' left on the same Top. It wants a neighbour whose d side touches this piece's g
                ' side.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' Exact equality is required, so this only matches because the
                                    ' anchor snap already aligned the piece.
                                    If (triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle du bas de gauche
            If trg2 = 1 Then
                ' As in the first block, a piece exactly 53 pixels lower at the same Left supplies
                ' an h number for this piece's b side.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If (triangle5_1.Top + 53 = ctrl3.Top And triangle5_1.Left = ctrl3.Left) Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' triangles d'origine
            For h = 1 To 61
                ' The occupancy check is repeated for this placement. The name test again keeps
                ' the piece from matching itself.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1") Then
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' affichage de la 1ere position sur la droite
            ' triangle d'origine

            If trg2 = 1 Then
                ' The window opens only when the mirror anchor was found. A rejection or an
                ' occupied spot has already left the method.
                Dim fenetre1 As New calculseul
                fenetre1.Show()
                ' triangle pivot bas droite
                If operation = 1 Then
                    ' The rows mirror the first window. Row one pairs the right-hand anchor's g
                    ' number with this piece's d number, 6.
                    fenetre1.chiffre1.Text = chiffre2g 'g
                    fenetre1.chiffre2.Text = chiffre1d
                    fenetre1.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g 'g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g 'g
                    End If
                    fenetre1.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If (mul = 1) Then
                        fenetre1.chiffre1.Text = chiffre2g 'g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g 'g
                    End If
                    fenetre1.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g 'g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g 'g
                    End If
                    fenetre1.signe1.Text = ":"
                End If
                ' triangle pivot bas gauche
                If (trd2 = 1) Then
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's d number with this piece's g number,
                        ' 8, using the same ordering rules as row one.
                        fenetre1.chiffre3.Text = chiffre3d
                        fenetre1.chiffre4.Text = chiffre1g 'g
                        fenetre1.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g 'g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g 'g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If (mul = 1) Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g 'g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g 'g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g 'g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g 'g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = ":"
                    End If
                End If
                ' triangle pivot haut gauche

                If (trh2 = 1) Then
                    If operation = 1 Then
                        ' Row three is built as in the first window, from chiffre4h and this
                        ' piece's b number, 7.
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                        fenetre1.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If (mul = 1) Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are marked with "/" and disabled, as in the first window.
                If trd2 = 0 Then
                    fenetre1.chiffre3.Text = "/"
                    fenetre1.chiffre4.Text = "/"
                    fenetre1.resultat2.Text = "/"
                    fenetre1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre1.chiffre5.Text = "/"
                    fenetre1.chiffre6.Text = "/"
                    fenetre1.resultat3.Text = "/"
                    fenetre1.resultat3.Enabled = False
                End If
                ' A single remaining operation leaves no total, so that box is disabled too.
                If trd2 = 0 And trh2 = 0 Then
                    fenetre1.total.Text = "/"
                    fenetre1.total.Enabled = False
                End If

                ' multiplication

                If chiffremultiple = 1 Then
                    ' Multiplier labels follow the same rule as in the first window, using the
                    ' trd2 and trh2 flags.
                    fenetre1.m1.Text = nombrechiffre & " x"
                    fenetre1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre1.m3.Text = nombrechiffre & " x"
                        fenetre1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre1.m5.Text = nombrechiffre & " x"
                        fenetre1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' affichage de la 1ere position sur la haut
        ' triangle d'origine

        If (trg1 = 0 And trg2 = 0) Then
            ' triangle pivot bas droite

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                ' Here the target Top is 53 pixels above the neighbour, so
                                ' triangle5_1.Top - ctrl.Top + 53 is near zero when the piece
                                ' rests on top of it. Example: neighbour Top 200 and a drop at Top
                                ' 150 give 150 - 200 + 53 = 3, so the piece snaps to Top 147 at
                                ' the neighbour's Left, if it is also within 10 pixels
                                ' horizontally.
                                If (triangle5_1.Top - ctrl.Top + 53 <= 10 And triangle5_1.Top - ctrl.Top + 53 >= -10 And triangle5_1.Left - ctrl.Left <= 10 And triangle5_1.Left - ctrl.Left >= -10) Then
                                    ' The piece below touches it with its h side, which accepts
                                    ' couleur 1 or 4.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the lower anchor's number for row one of
                                        ' this window.
                                        chiffre2h = chiffreh
                                        triangle5_1.Top = ctrl.Top - 53
                                        triangle5_1.Left = ctrl.Left
                                        triangle5_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_1.Top = triangle5_2.Top
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' triangle du bas de droite
            If trg3 = 1 Then
                ' From the raised position, this search looks 30 pixels left on the same Top for a
                ' neighbour's d side. A match fills chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle5_1.Left - 30 = ctrl2.Left And triangle5_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle du bas de gauche
            If (trg3 = 1) Then
                ' Looks 30 pixels right on the same Top for a placed neighbour, testing its g side
                ' against couleur 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (triangle5_1.Left + 30 = ctrl3.Left And triangle5_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_1.Top = triangle5_2.Top
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' triangles d'origine
            For h = 1 To 61
                ' Occupancy check for the raised placement. It runs before the window, so a taken
                ' spot sends the piece back without opening anything.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And ctrl4.Name <> "triangle5_1") Then
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' affichage de la 1ere position sur la haut
            ' triangle d'origine
            If (trg3 = 1) Then
                ' The third window is built only when the piece rests on top of an anchor.
                Dim fenetre2 As New calculseul
                fenetre2.Show()
                ' triangle pivot bas droite
                If operation = 1 Then
                    ' Row one pairs the lower anchor's h number with this piece's b number, 7.
                    fenetre2.chiffre1.Text = chiffre2h
                    fenetre2.chiffre2.Text = chiffre1b 'b
                    fenetre2.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2h > chiffre1b Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b 'b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b 'b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If (mul = 1) Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b 'b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b 'b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2h > chiffre1b Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b 'b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b 'b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                ' triangle pivot bas gauche
                If (trd3 = 1) Then
                    ' Row two pairs chiffre3d with this piece's g number, 8, with larger-first
                    ' order for subtraction and division.
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If (mul = 1) Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                ' triangle pivot haut gauche

                If (trh3 = 1) Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If (mul = 1) Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are shown as "/" and disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If

                ' multiplication

                If chiffremultiple = 1 Then
                    ' Multiplier labels are written for row one and for each extra row whose flag
                    ' is set.
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' qd il n'y a pas de triangle à la 1ere position'
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor matched and nothing exited earlier, so the piece returns to triangle5_2's
            ' location. It was never disabled in this case, so Enabled is left as it is.
            triangle5_1.Top = triangle5_2.Top
            triangle5_1.Left = triangle5_2.Left
        End If
        ' si performance validé
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The three placement blocks exclude each other: the second runs only when trg1 is 0,
            ' and the third only when both earlier flags are 0. At most one flag is set, so a
            ' successful drop adds exactly 1. Drops that exited early are never counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
