' Handles the release of the draggable triangle38_3 piece on Panel1. It tries to snap the piece
' against a piece already placed, checks the pieces that would then touch its other sides, and
' opens a calculseul window with the number pairs found. Three placements are tried in order: to
' the right of a placed piece, to its left, then above it, each only when the earlier ones did not
' snap. Placed pieces are found by rebuilding names of the form triangle<n>_<k> and treating
' disabled controls as placed. Each side is read by setting couleur1 before couleur_triangle and
' reading couleur after it, then setting chiffre before chiffrage and reading chiffred, chiffreg
' or chiffreh after it. Any colour clash or overlap sends the piece back to triangle38_2's
' position and ends the handler, while a successful snap raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle38_3. Only the left button clears
    ''' _mouseDown, but any button other than 2 still runs all of the drop logic below.
    ''' </summary>
    Private Sub triangle38_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_3.MouseUpEvent
        ' fenetre, fenetre1 and fenetre2 each hold the calculseul window for one placement.
        ' Placement 2 runs only when placement 1 did not snap, and placement 3 only when neither
        ' did, so at most one of the three windows is created per release.
        Dim fenetre As calculseul
        Dim fenetre1 As calculseul
        Dim fenetre2 As calculseul
        ' Button 2 swaps the visible piece for triangle38_4. The drop logic below does not run after
        ' a right release.
        If e.button = 2 Then
            triangle38_3.Visible = False
            triangle38_4.Visible = True
            ' BringToFront draws the swapped-in triangle38_4 above the other controls on the
            ' panel, so it is not hidden behind pieces that overlap it.
            triangle38_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Clears the flags left by the previous release. trg1, trg2 and trg3 mark a snap for
        ' placements 1, 2 and 3. trd* and trh* mark a matched second and third neighbour for that
        ' placement, and every later branch and window fill-in tests them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own sides. The fill-ins below pair g=8 with a
        ' neighbour's d number, d=9 with a neighbour's g number, and b=4 with a neighbour's h
        ' number.
        chiffre1g = 8
        chiffre1d = 9
        chiffre1b = 4

        ' Placement 1 looks for a placed piece to whose right this one can attach. Each of the 183
        ' rebuilt names (61 numbers times 3 suffixes) is compared against every control in Panel1,
        ' so the cost of each scan grows with the panel's control count.
        For a = 1 To 61
            ' Stepping by 2 from 2 gives the suffixes 2, 4 and 6 only, so only those pieces can
            ' serve as anchors here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top limit leaves out
                        ' any control whose Top is within one triangle1_1 height of socle1's top,
                        ' or below that line.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of the word triangle, so
                            ' triangle12_4 gives coul12_4d, the name of that piece's d side.
                            ' couleur is only read after couleur_triangle has run with this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px around the spot 30 px right of the placed
                            ' piece, at the same height. Example: a placed piece at Left 200, Top
                            ' 100 and a drop at Left 235, Top 95 give 235-230=5 and 95-100=-5.
                            ' Both fall inside, so the piece snaps to Left 230, Top 100.
                            If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left + 30) <= 10 And triangle38_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 2 and 4 on the placed piece's d side are accepted.
                                ' Any other colour rejects the drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side, so the number chiffrage leaves
                                    ' in chiffred belongs to it. It is kept in chiffre2d, which
                                    ' row 1 of the window pairs with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly into place and disables the piece, so the
                                    ' disabled-means-placed rule used by the scans now covers it.
                                    ' The loop keeps running, so a later control within 10 px of
                                    ' the new position can move it again and overwrite chiffre2d.
                                    triangle38_3.Top = ctrl.Top
                                    triangle38_3.Left = ctrl.Left + 30
                                    triangle38_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle38_2's
                                    ' position and the handler ends, with no counter change and no
                                    ' calculseul window.
                                    triangle38_3.Top = triangle38_2.Top
                                    triangle38_3.Left = triangle38_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only after a placement-1 snap. It looks for the piece touching this one's
        ' right edge, which must sit exactly 30 px to the right at the same Top. Unlike the first
        ' scan, there is no tolerance and no socle1 limit.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For the right-hand neighbour the g side is read, and colours 1
                                ' and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The comparison uses the position set by the snap above, so this
                                ' search only works after the first scan has moved the piece.
                                If triangle38_3.Left + 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece goes back to
                                        ' triangle38_2's spot and is enabled again, because the
                                        ' first scan had disabled it.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        triangle38_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Next comes the piece directly below, which must have the same Left and a Top exactly 53
        ' px lower. Its h side is checked with colours 3 and 4 accepted, and its number goes to
        ' chiffre4h.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with this piece snapped at Top 100, only a placed piece
                                ' at Top 153 and the same Left qualifies; 152 or 154 do not.
                                If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        triangle38_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not a snap happened. If a placed piece with an odd
        ' suffix (1, 3 or 5) sits exactly on this piece's position, the drop is undone. The name
        ' test stops the piece from matching itself, since triangle38_3 has suffix 3 and is
        ' disabled after a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                ' The piece is re-enabled, so the scans no longer count it as
                                ' placed, and it is sent back to triangle38_2's spot. The handler
                                ' ends before the counter update at the end.
                                triangle38_3.Enabled = True
                                triangle38_3.Top = triangle38_2.Top
                                triangle38_3.Left = triangle38_2.Left
                                triangle38_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Placement 1 succeeded, so a calculseul window is opened. Row 1 is filled from the
        ' snapped side, chiffre2d against chiffre1g. Rows 2 and 3 are filled only where trd1 and
        ' trh1 were set. Which operand goes first and which sign is shown both depend on
        ' operation, from 1 to 4.
        If trg1 = 1 Then
            fenetre = New calculseul
            fenetre.Show()

            ' Addition always puts the neighbour's number first. Subtraction and division put
            ' whichever value compares greater first, which keeps a - b from going below zero.
            ' Multiplication picks the order at random.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            Else
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        fenetre.chiffre1.Text = chiffre2d
                        fenetre.chiffre2.Text = chiffre1g
                    Else
                        fenetre.chiffre1.Text = chiffre1g
                        fenetre.chiffre2.Text = chiffre2d
                    End If
                    fenetre.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Int(2*Rnd()+1) is 1 or 2
                        ' because Rnd lies in [0,1). For example, Rnd 0.3 gives Int(1.6)=1,
                        ' putting the neighbour's number first, and Rnd 0.7 gives Int(2.4)=2,
                        ' putting this piece's number first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre1.Text = chiffre2d
                            fenetre.chiffre2.Text = chiffre1g
                        Else
                            fenetre.chiffre1.Text = chiffre1g
                            fenetre.chiffre2.Text = chiffre2d
                        End If
                        fenetre.signe1.Text = "x"
                    Else
                        ' For any operation value outside 1 to 4, chiffre1, chiffre2 and signe1
                        ' are left as calculseul created them.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                fenetre.chiffre1.Text = chiffre2d
                                fenetre.chiffre2.Text = chiffre1g
                            Else
                                fenetre.chiffre1.Text = chiffre1g
                                fenetre.chiffre2.Text = chiffre2d
                            End If
                            fenetre.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right-hand neighbour's g number chiffre3g with this piece's d number
            ' chiffre1d, using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            fenetre.chiffre3.Text = chiffre3g
                            fenetre.chiffre4.Text = chiffre1d
                        Else
                            fenetre.chiffre3.Text = chiffre1d
                            fenetre.chiffre4.Text = chiffre3g
                        End If
                        fenetre.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row draws its own random order, so with multiplication the
                            ' three rows can end up in different orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                fenetre.chiffre3.Text = chiffre3g
                                fenetre.chiffre4.Text = chiffre1d
                            Else
                                fenetre.chiffre3.Text = chiffre1d
                                fenetre.chiffre4.Text = chiffre3g
                            End If
                            fenetre.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number chiffre4h with this piece's b number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                fenetre.chiffre5.Text = chiffre4h
                                fenetre.chiffre6.Text = chiffre1b
                            Else
                                fenetre.chiffre5.Text = chiffre1b
                                fenetre.chiffre6.Text = chiffre4h
                            End If
                            fenetre.signe3.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' A row with no neighbour shows / in both operands and its result. Its result box is
            ' disabled, so it cannot be filled in.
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
            ' When both extra rows are missing, the total box is disabled too, leaving row 1 as
            ' the only active sum.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the multiplier labels show nombrechiffre followed by x;
            ' for example, 3 gives "3 x". Row 1 always gets them, while rows 2 and 3 get them only
            ' when their neighbour exists.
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

        ' Placement 2 is tried only when placement 1 did not snap. It uses the same scan, but aims
        ' 30 px left of a placed piece and reads that piece's g side, accepting colours 1 and 4.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a placed piece at Left 200, Top 100 and a drop at Left
                                ' 165, Top 104 give 165-170=-5 and 104-100=4. Both are inside the
                                ' window, so the piece snaps to Left 170, Top 100.
                                If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left - 30) <= 10 And triangle38_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The placed piece's g number goes to chiffre2g, which row
                                        ' 1 of fenetre1 pairs with this piece's d number.
                                        chiffre2g = chiffreg
                                        triangle38_3.Top = ctrl.Top
                                        triangle38_3.Left = ctrl.Left - 30
                                        triangle38_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' On a colour mismatch the piece returns to triangle38_2's
                                        ' position and the handler ends, with no counter change
                                        ' and no window.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Only after a left snap, it looks for a piece exactly 30 px left of this one's new
            ' position at the same Top. That piece's d side is read with colours 2 and 4 accepted,
            ' and it fills chiffre3d and trd2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch re-enables the piece and sends it back,
                                            ' undoing the left snap.
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The piece directly below is checked by the same 53 px rule as in placement 1,
            ' filling chiffre4h and trh2.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-position overlap check against placed odd-suffix pieces. A
            ' clash undoes the left snap and ends the handler before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                    triangle38_3.Enabled = True
                                    triangle38_3.Top = triangle38_2.Top
                                    triangle38_3.Left = triangle38_2.Left
                                    triangle38_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the left snap, row 1 pairs the placed piece's g number chiffre2g with chiffre1d.
            ' Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                fenetre1 = New calculseul
                fenetre1.Show()

                If operation = 1 Then
                    fenetre1.chiffre1.Text = chiffre2g
                    fenetre1.chiffre2.Text = chiffre1d
                    fenetre1.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            fenetre1.chiffre1.Text = chiffre2g
                            fenetre1.chiffre2.Text = chiffre1d
                        Else
                            fenetre1.chiffre1.Text = chiffre1d
                            fenetre1.chiffre2.Text = chiffre2g
                        End If
                        fenetre1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same coin flip as above: Int(2*Rnd()+1) gives 1 or 2 and chooses
                            ' which operand comes first.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                fenetre1.chiffre1.Text = chiffre2g
                                fenetre1.chiffre2.Text = chiffre1d
                            Else
                                fenetre1.chiffre1.Text = chiffre1d
                                fenetre1.chiffre2.Text = chiffre2g
                            End If
                            fenetre1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    fenetre1.chiffre1.Text = chiffre2g
                                    fenetre1.chiffre2.Text = chiffre1d
                                Else
                                    fenetre1.chiffre1.Text = chiffre1d
                                    fenetre1.chiffre2.Text = chiffre2g
                                End If
                                fenetre1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre3.Text = chiffre3d
                        fenetre1.chiffre4.Text = chiffre1g
                        fenetre1.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fenetre1.chiffre3.Text = chiffre3d
                                fenetre1.chiffre4.Text = chiffre1g
                            Else
                                fenetre1.chiffre3.Text = chiffre1g
                                fenetre1.chiffre4.Text = chiffre3d
                            End If
                            fenetre1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    fenetre1.chiffre3.Text = chiffre3d
                                    fenetre1.chiffre4.Text = chiffre1g
                                Else
                                    fenetre1.chiffre3.Text = chiffre1g
                                    fenetre1.chiffre4.Text = chiffre3d
                                End If
                                fenetre1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        fenetre1.chiffre3.Text = chiffre3d
                                        fenetre1.chiffre4.Text = chiffre1g
                                    Else
                                        fenetre1.chiffre3.Text = chiffre1g
                                        fenetre1.chiffre4.Text = chiffre3d
                                    End If
                                    fenetre1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                        fenetre1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                fenetre1.chiffre5.Text = chiffre4h
                                fenetre1.chiffre6.Text = chiffre1b
                            Else
                                fenetre1.chiffre5.Text = chiffre1b
                                fenetre1.chiffre6.Text = chiffre4h
                            End If
                            fenetre1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    fenetre1.chiffre5.Text = chiffre4h
                                    fenetre1.chiffre6.Text = chiffre1b
                                Else
                                    fenetre1.chiffre5.Text = chiffre1b
                                    fenetre1.chiffre6.Text = chiffre4h
                                End If
                                fenetre1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Missing rows are filled with / and disabled exactly as in fenetre, driven here
                ' by trd2 and trh2.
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
                If trd2 = 0 And trh2 = 0 Then
                    fenetre1.total.Text = "/"
                    fenetre1.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in fenetre, here keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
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


        ' Placement 3 runs only when neither side placement snapped. It attaches this piece above
        ' a placed piece, with the target Top 53 px higher at the same Left. That piece's h side
        ' is checked, accepting colours 3 and 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a placed piece at Left 200, Top 160 and a drop at Left
                                ' 205, Top 110 give 110-160+53=3 and 205-200=5. Both are within
                                ' ±10, so the piece snaps to Left 200, Top 107.
                                If triangle38_3.Top - ctrl.Top + 53 <= 10 And triangle38_3.Top - ctrl.Top + 53 >= -10 And triangle38_3.Left - ctrl.Left <= 10 And triangle38_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower piece's h number goes to chiffre2h, which row
                                        ' 1 of fenetre2 pairs with this piece's b number
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle38_3.Top = ctrl.Top - 53
                                        triangle38_3.Left = ctrl.Left
                                        triangle38_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' On a colour mismatch the piece returns to triangle38_2's
                                        ' position and the handler ends.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' It looks for a neighbour 30 px left of the snapped position at the same Top. That
            ' piece's d side is read with colours 2 and 4 accepted, filling chiffre3d and setting
            ' trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            ' A mismatch re-enables the piece and sends it back,
                                            ' undoing the upward snap.
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' It then looks for a neighbour 30 px to the right on its g side, with colours 1 and 4
            ' accepted. This fills chiffre3g and also sets trd3, so either side neighbour switches
            ' row 2 on.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle38_3.Left + 30 = ctrl3.Left And triangle38_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check runs again. A clash undoes the upward snap and ends the
            ' handler.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                    triangle38_3.Enabled = True
                                    triangle38_3.Top = triangle38_2.Top
                                    triangle38_3.Left = triangle38_2.Left
                                    triangle38_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the upward snap, row 1 pairs chiffre2h with chiffre1b. Row 2 reads chiffre3d
            ' against chiffre1g, and row 3 reads chiffre4h against chiffre1b.
            If trg3 = 1 Then
                fenetre2 = New calculseul
                fenetre2.Show()

                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2h
                    fenetre2.chiffre2.Text = chiffre1b
                    fenetre2.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            fenetre2.chiffre1.Text = chiffre2h
                            fenetre2.chiffre2.Text = chiffre1b
                        Else
                            fenetre2.chiffre1.Text = chiffre1b
                            fenetre2.chiffre2.Text = chiffre2h
                        End If
                        fenetre2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Same coin flip: Int(2*Rnd()+1) gives 1 or 2 and chooses the operand
                            ' order for this row.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                fenetre2.chiffre1.Text = chiffre2h
                                fenetre2.chiffre2.Text = chiffre1b
                            Else
                                fenetre2.chiffre1.Text = chiffre1b
                                fenetre2.chiffre2.Text = chiffre2h
                            End If
                            fenetre2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    fenetre2.chiffre1.Text = chiffre2h
                                    fenetre2.chiffre2.Text = chiffre1b
                                Else
                                    fenetre2.chiffre1.Text = chiffre1b
                                    fenetre2.chiffre2.Text = chiffre2h
                                End If
                                fenetre2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                fenetre2.chiffre3.Text = chiffre3d
                                fenetre2.chiffre4.Text = chiffre1g
                            Else
                                fenetre2.chiffre3.Text = chiffre1g
                                fenetre2.chiffre4.Text = chiffre3d
                            End If
                            fenetre2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    fenetre2.chiffre3.Text = chiffre3d
                                    fenetre2.chiffre4.Text = chiffre1g
                                Else
                                    fenetre2.chiffre3.Text = chiffre1g
                                    fenetre2.chiffre4.Text = chiffre3d
                                End If
                                fenetre2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                fenetre2.chiffre5.Text = chiffre4h
                                fenetre2.chiffre6.Text = chiffre1b
                            Else
                                fenetre2.chiffre5.Text = chiffre1b
                                fenetre2.chiffre6.Text = chiffre4h
                            End If
                            fenetre2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    fenetre2.chiffre5.Text = chiffre4h
                                    fenetre2.chiffre6.Text = chiffre1b
                                Else
                                    fenetre2.chiffre5.Text = chiffre1b
                                    fenetre2.chiffre6.Text = chiffre4h
                                End If
                                fenetre2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Rows without a set flag get / and disabled result boxes as in the other two
                ' windows. The total is disabled when both trd3 and trh3 are 0.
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
                If trd3 = 0 And trh3 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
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

        ' Any of the three snaps counts as one placed piece, and the new count is shown in
        ' compteur. A drop undone by one of the Exit Sub branches above never reaches this point,
        ' so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        'si le triangle ne rejoint pas le cercle, il revient a sa place

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_3.Top = triangle38_2.Top
            triangle38_3.Left = triangle38_2.Left
        End If

    End Sub

End Class
