' Handles the release of the draggable piece triangle30_3 on Panel1. It decides whether the piece
' locks against pieces already placed and, if it does, opens a calculseul window listing the
' calculations to solve. Three placements are tried in turn: with an anchor piece on its left,
' with an anchor on its right, and sitting above an anchor. Each one first looks for an anchor
' within 10 pixels, snaps to it exactly and disables the piece. It then looks for exact neighbours
' on the other sides. A side matches by the couleur value set after couleur_triangle runs on a
' name built from the neighbour and the side letter; its number is read through chiffrage. Any
' mismatch or overlap sends the piece back to triangle30_2's position. The tr flags, the chiffre
' values, operation, chiffremultiple, nombrechiffre and compteurtriangle are fields shared with
' the rest of the form.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Mouse-up ends a drag of this piece, and the whole placement decision happens here. Each path
    ''' that rejects the drop returns early with Exit Sub, after moving triangle30_3 back onto
    ''' triangle30_2's Top and Left. When none of the three placements succeeds, the final block
    ''' does the same.
    ''' </summary>
    Private Sub triangle30_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_3.MouseUpEvent
        ' A new calculseul window is created only on a successful snap, so a rejected drop opens
        ' no window.
        Dim fenetre As calculseul
        ' The right button swaps in triangle30_4 at the front. The rest of the handler does not run
        ' for triangle30_3 afterwards.
        If e.button = 2 Then

            triangle30_3.Visible = False
            triangle30_4.Visible = True
            triangle30_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the shared drag flag. Any other button that is not the
        ' right button still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The tr flags are form fields rather than locals, so they keep their values from the
        ' previous drop. They must be reset before any scan reads them. In each flag, g records
        ' the anchor snap, d the side neighbour and h the neighbour below, and the suffixes 1, 2
        ' and 3 match the three placements.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece: 4 on its left side, 9 on its right side and 1
        ' on its bottom. Each is paired with the number on the touching side of a neighbour.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 1
        ' The neighbours are found by name. For every "triangleN_M" with N from 1 to 61 and M in
        ' 2, 4, 6, the loop scans all of Panel1.Controls. The cost is 183 names times the number
        ' of controls, for every scan in this handler.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give the name "triangle12_4".
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control has already been locked in place. It can serve as an
                        ' anchor only if its top lies above socle1's top by more than one piece
                        ' height, taken from triangle1_1. The follow-up neighbour scans do not
                        ' apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" becomes "12_4" and the key becomes "coul12_4d". The
                            ' trailing letter names the side being tested: d for the anchor's
                            ' right side, because this piece sits to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The check below reads couleur, so this call must come before it.
                            ' couleur is a shared field, and every candidate in the loop
                            ' overwrites it.
                            couleur_triangle()
                            ' The target spot is the anchor's Top, with Left shifted 30 pixels
                            ' right. A drop counts if both differences are within ±10. Example: an
                            ' anchor at Top 100, Left 60 gives a target of (100, 90). A drop at
                            ' (105, 95) differs by 5 and 5, so it snaps.
                            If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left + 30) <= 10 And triangle30_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 1 or 4 lets the anchor's right side meet this
                                ' piece. Any other value within snapping range rejects the whole
                                ' drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is driven by the chiffre key set just above. Its
                                    ' result for a d side is read from chiffred and kept as the
                                    ' anchor's number for the first calculation.
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset, so the later scans can
                                    ' test neighbours with strict equality instead of a tolerance.
                                    ' Disabling it marks it as placed, which the other pieces'
                                    ' scans test for.
                                    triangle30_3.Top = ctrl.Top
                                    triangle30_3.Left = ctrl.Left + 30
                                    triangle30_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle30_2's
                                    ' position. It does not need re-enabling here, because this
                                    ' branch runs before any snap in this scan has disabled it.
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next


            Next
        Next
        ' The d and h scans run only after an anchor has snapped the piece to exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' With g, the key tests a neighbour's left side, which faces this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match: the neighbour must sit precisely 30 pixels right of
                                ' the snapped piece, on the same row. An unsnapped piece never
                                ' satisfies this.
                                If triangle30_3.Left + 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                    ' A couleur of 2 or 4 accepts the left side. On a mismatch the
                                    ' piece was already disabled by the snap, so the else branch
                                    ' re-enables it as well as moving it back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept in chiffre3g for the
                                        ' second calculation, where it is paired with this piece's
                                        ' right number.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection undoes the snap entirely: it restores the home
                                        ' position and the Enabled state. The handler then exits
                                        ' before any window is opened or any count is made.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next



                Next
            Next
        End If
        ' This looks for a piece directly below, whose h side meets this piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece below must sit exactly 53 pixels lower and at the same
                                ' Left. Here, 53 is the vertical step used for the h sides in all
                                ' three placements.
                                If triangle30_3.Top + 53 = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                    ' A couleur of 3 or 4 accepts the h side. The number goes to
                                    ' chiffre4h, which all three placements use for the third
                                    ' calculation.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        triangle30_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is an overlap check. The suffixes 1, 3 and 5 are the odd-numbered pieces, the same
        ' group as triangle30_3. Any locked one standing exactly where this piece snapped makes
        ' the drop invalid.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required: after a snap, triangle30_3 is itself
                            ' disabled and matches its own position. Without that test, every snap
                            ' would be rejected.
                            If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                triangle30_3.Enabled = True
                                triangle30_3.Top = triangle30_2.Top
                                triangle30_3.Left = triangle30_2.Left
                                triangle30_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' The window opens only for the first placement's success. Row 1 always gets a
        ' calculation. Rows 2 and 3 are filled only for the neighbours that were found.
        If trg1 = 1 Then
            fenetre = New calculseul
            fenetre.Show()
            ' operation picks the calculation: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division. The row pairs the anchor's right number with this piece's left number,
            ' 4.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value is shown first. Example: chiffre2d = 7 shows "7
                ' - 4". chiffre2d = 2 shows "4 - 2".
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int of that
                ' gives 1 or 2, so each operand order is equally likely.
                Randomize()
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's left number, chiffre3g, with this piece's right
            ' number, 9. It uses the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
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
            ' Row 3 pairs the number below, chiffre4h, with this piece's bottom number, 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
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
            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' row 1 can be answered.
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
            ' When neither extra row exists, the total is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand shown gets a prefix built from nombrechiffre
            ' followed by " x". Rows 2 and 3 get it only if they are in use.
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


        ' The second placement is tried only when the first found no anchor within range. Here,
        ' this piece sits to the left of the anchor.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The key ends in g because the anchor's left side faces this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. Example: an
                                ' anchor at (100, 90) targets Left 60, so a drop at Left 52
                                ' (difference −8) still snaps.
                                If triangle30_3.Top - ctrl.Top <= 10 And triangle30_3.Top - ctrl.Top >= -10 And triangle30_3.Left - (ctrl.Left - 30) <= 10 And triangle30_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_3.Top = ctrl.Top
                                        triangle30_3.Left = ctrl.Left - 30
                                        triangle30_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. It is a shared
                                        ' field.
                                        gauche = 1
                                    Else
                                        ' This is a mismatch before any snap in this scan. The
                                        ' piece is not yet disabled here, so only its position is
                                        ' restored.
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next


                Next
            Next


            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Once snapped, a neighbour exactly 30 pixels to the left on
                                    ' the same row is tested on its d side. A couleur of 1 or 4 is
                                    ' required.
                                    If triangle30_3.Left - 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next



                    Next
                Next
            End If
            ' The piece below is tested the same way as in the first placement, with a 53-pixel
            ' drop and a couleur of 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Because the snap is exact, equality is used here rather than
                                    ' the ±10 tolerance.
                                    If triangle30_3.Top + 53 = ctrl3.Top And triangle30_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' This overlap check sits inside the second placement's block, so it runs here even
            ' when trg2 is 0. With no snap, it compares the piece's raw drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                    triangle30_3.Enabled = True
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    triangle30_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' The operand sides are mirrored from the first placement. The anchor's left number
            ' meets this piece's right number, 9, and the left neighbour's right number meets 4.
            If trg2 = 1 Then
                fenetre = New calculseul
                fenetre.Show()
                If operation = 1 Then
                    ' For addition the anchor's number always comes first, followed by this
                    ' piece's 9.
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"

                End If
                ' Row 2 uses chiffre3d, the left neighbour's number, against this piece's left
                ' value, 4.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is built as in the first placement, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' As before, missing rows become "/" with disabled result boxes. The total is
                ' disabled when both are missing.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                ' The prefix rule is the same as in the first placement, applied only to the rows
                ' in use.
                If chiffremultiple = 1 Then

                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then

                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' The third placement is tried only when no side anchor was found. Here, this piece sits
        ' directly above the anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The key ends in h because the anchor's h side is what touches
                                ' this piece from below.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares this piece's Top with the anchor's Top minus
                                ' 53. Example: an anchor at (200, 120) and a drop at (150, 125)
                                ' give 150 − 200 + 53 = 3 and 5, both within ±10, so the piece
                                ' snaps to (147, 120).
                                If triangle30_3.Top - ctrl.Top + 53 <= 10 And triangle30_3.Top - ctrl.Top + 53 >= -10 And triangle30_3.Left - ctrl.Left <= 10 And triangle30_3.Left - ctrl.Left >= -10 Then
                                    ' A couleur of 3 or 4 accepts the h side. The number is kept
                                    ' in chiffre2h for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap sets the piece exactly one 53-pixel step above
                                        ' the anchor, in the same column.
                                        triangle30_3.Top = ctrl.Top - 53
                                        triangle30_3.Left = ctrl.Left
                                        triangle30_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_3.Top = triangle30_2.Top
                                        triangle30_3.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next


                Next
            Next
            ' After the vertical snap, a piece exactly 30 pixels to the left on the same row is
            ' tested on its d side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_3.Left - 30 = ctrl2.Left And triangle30_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next



                    Next
                Next
            End If
            ' A piece exactly 30 pixels to the right is tested on its g side. A match also sets
            ' trd3, so either side neighbour enables row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_3.Left + 30 = ctrl3.Left And triangle30_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' A match here also overwrites chiffre3g. Row 2 below
                                            ' still reads chiffre3d and chiffre1g.
                                            trd3 = 1
                                        Else
                                            triangle30_3.Top = triangle30_2.Top
                                            triangle30_3.Left = triangle30_2.Left
                                            triangle30_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' This overlap check matches the other two: a locked odd-numbered piece at the exact
            ' same spot cancels the drop.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_3.Top = ctrl4.Top And triangle30_3.Left = ctrl4.Left And ctrl4.Name <> "triangle30_3" Then
                                    triangle30_3.Enabled = True
                                    triangle30_3.Top = triangle30_2.Top
                                    triangle30_3.Left = triangle30_2.Left
                                    triangle30_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window opens for the vertical placement. Row 1 pairs the anchor's number,
            ' chiffre2h, with this piece's bottom value, 1.
            If trg3 = 1 Then
                fenetre = New calculseul
                fenetre.Show()
                If operation = 1 Then
                    ' For addition the anchor's number comes first, then 1.
                    fenetre.chiffre1.Text = chiffre2h
                    fenetre.chiffre2.Text = chiffre1b
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = ":"
                End If
                ' Row 2 uses chiffre3d and this piece's left value, 4, under the same four
                ' operation rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"

                    End If
                End If
                ' Row 3 reads trh3 and chiffre4h with the bottom value, 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Unused rows are marked "/" and disabled, exactly as in the other placements.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If

                ' The nombrechiffre prefix is added only to the rows that are in use.
                If chiffremultiple = 1 Then

                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then

                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Exactly one placement can snap per drop, so the shared counter goes up by one, and its
        ' text is refreshed to show the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor was found within range on any side, so the piece goes back to triangle30_2's
        ' position. Its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_3.Top = triangle30_2.Top
            triangle30_3.Left = triangle30_2.Left

        End If

    End Sub


End Class
