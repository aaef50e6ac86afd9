' Handles the mouse release on tile triangle30_5: it tries to snap the tile against an already
' placed tile, checks the couleur value of each edge it touches, and, if the placement holds,
' opens a calculseul form with arithmetic rows built from the numbers on those edges. Three
' placements are tried in order: to the right of an anchor, to its left, then above it. Each later
' one runs only while the earlier flags (trg1, trg2) are still 0. Edge data passes through shared
' fields: a name goes into couleur1 or chiffre, couleur_triangle or chiffrage is called, and
' couleur or chiffreg/chiffred/chiffreh is read back. Any edge mismatch or overlap sends the tile
' back to triangle30_2's position and leaves at once. The shared operation value picks the sign,
' and compteurtriangle counts each drop that lands.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle30_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_5.MouseUpEvent


        ' Button 2 swaps this tile for its variant triangle30_6. BringToFront keeps the variant
        ' drawn above the other panel controls. The placement checks below do not run after the
        ' swap.
        If e.button = 2 Then
            triangle30_5.Visible = False
            triangle30_6.Visible = True
            triangle30_6.BringToFront()
            Exit Sub
        End If

        ' Releasing button 1 clears _mouseDown. The placement checks below run for any button but
        ' the right one.
        If e.button = 1 Then

            _mouseDown = False


        End If

        ' Every later block branches on these flags, so they must be zeroed on each release. trgN
        ' becomes 1 when placement strategy N snaps the tile. trdN and trhN become 1 when a side
        ' or lower neighbour also matches. A 1 left over from an earlier drop would open a form
        ' for a drop that never landed.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this tile's own edges: 1 on the left (g), 4 on the right (d)
        ' and 9 on the bottom (b). Each row of the exercise pairs one of them with the number on
        ' the neighbouring edge that touches it.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 9

        ' Strategy 1 places the tile to the right of an anchor. Candidate names are triangle1_2
        ' through triangle61_6, using only the even second indexes 2, 4 and 6. Each name gets a
        ' full pass over Panel1.Controls, so the panel is walked 183 times here.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False is the "placed" marker, the same one this handler sets
                        ' on its own tile after a snap. The Top test keeps only anchors whose Top
                        ' is strictly less than socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the 8-letter "triangle" prefix and keeps
                            ' the whole suffix, because 12 characters is more than the longest
                            ' suffix. For example, "triangle12_4" becomes "coul12_4d". The
                            ' trailing d selects the anchor's right edge, which is the edge this
                            ' tile's left side will touch.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' The check below reads couleur, so this call must leave couleur set
                            ' for the name just placed in couleur1.
                            couleur_triangle()


                            ' Loose ±10 px window around the slot 30 px right of the anchor.
                            ' Example: anchor at Left 100, Top 200, and tile released at Left 135,
                            ' Top 195. Then 135 − 130 = 5 and 195 − 200 = −5, so it snaps.
                            If triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left + 30) <= 10 And triangle30_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d edge accepts couleur 3 or 4. The other checks accept 1 or 4
                                ' for a g edge and 2 or 4 for an h edge, so 4 fits every edge.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads the name in chiffre and leaves the edge
                                    ' number in chiffred. It is copied at once into chiffre2d
                                    ' because later chiffrage calls overwrite the shared result
                                    ' fields.
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' The tile snaps to the exact slot so the neighbour checks
                                    ' below can use strict equality instead of a tolerance.
                                    ' Disabling the tile marks it as placed.
                                    triangle30_5.Top = ctrl.Top
                                    triangle30_5.Left = ctrl.Left + 30
                                    triangle30_5.Enabled = False


                                    trg1 = 1

                                Else

                                    ' Near a right edge whose couleur does not fit, the tile
                                    ' returns to triangle30_2's position and the handler exits. No
                                    ' form opens and the counter does not move.
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next
        ' This block runs only after a strategy 1 snap. It looks for a placed tile exactly 30 px
        ' to the right at the same Top; its g edge faces this tile's right side.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a tile snapped at Left 130, Top 200 matches a placed
                                ' control at exactly Left 160, Top 200. Because placed tiles sit
                                ' on snapped positions, exact equality is enough.
                                If triangle30_5.Left + 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' This rollback also restores Enabled = True, since the
                                        ' tile was disabled at the snap. Without it the tile would
                                        ' stay marked as placed while sitting back at
                                        ' triangle30_2's position.
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If


        ' Next it looks for a placed tile directly below, exactly 53 px lower at the same Left.
        ' That tile's h edge meets this tile's bottom, whose number is chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: a tile at Top 200 matches a placed control at Top 253
                                ' with the same Left.
                                If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1


                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If


        ' The overlap check runs over the odd-indexed names (triangle1_1 … triangle61_5) whether
        ' or not a snap happened. A placed tile at exactly the same Top and Left cancels the drop.
        ' The name test excludes triangle30_5 itself, which is in this odd-indexed set.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then



                            If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_5" Then


                                ' Re-enabling the tile clears the placed marker that a snap above
                                ' may have set, so the returned tile can be dragged again.
                                triangle30_5.Enabled = True
                                triangle30_5.Top = triangle30_2.Top
                                triangle30_5.Left = triangle30_2.Left
                                triangle30_5.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next


        ' Each successful strategy 1 drop creates and shows a new calculseul form, enables Timer2
        ' and sets valide to "1". The rest of this block fills the rows of that form.
        If trg1 = 1 Then


            Dim calculsuite As New calculseul()
            calculsuite.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 pairs the anchor's right-edge number (chiffre2d) with this tile's left number
            ' (chiffre1g). Operation 1 (addition) keeps that order fixed.
            If operation = 1 Then

                calculsuite.chiffre1.Text = chiffre2d
                calculsuite.chiffre2.Text = chiffre1g
                calculsuite.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the operand that compares greater first. Example: chiffre2d 3
                ' and chiffre1g 1 shows "3 - 1". On equal values the Else branch runs, which puts
                ' this tile's number first.
                If chiffre2d > chiffre1g Then
                    calculsuite.chiffre1.Text = chiffre2d
                    calculsuite.chiffre2.Text = chiffre1g
                Else
                    calculsuite.chiffre1.Text = chiffre1g
                    calculsuite.chiffre2.Text = chiffre2d
                End If
                calculsuite.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so 2 × Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Example: Rnd 0.7 gives 2.4, so mul is 2 and this tile's number goes first.
                ' The multiplication order is a coin flip.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculsuite.chiffre1.Text = chiffre2d
                    calculsuite.chiffre2.Text = chiffre1g
                Else
                    calculsuite.chiffre1.Text = chiffre1g
                    calculsuite.chiffre2.Text = chiffre2d
                End If
                calculsuite.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, but with the ":" sign.
                If chiffre2d > chiffre1g Then
                    calculsuite.chiffre1.Text = chiffre2d
                    calculsuite.chiffre2.Text = chiffre1g
                Else
                    calculsuite.chiffre1.Text = chiffre1g
                    calculsuite.chiffre2.Text = chiffre2d
                End If
                calculsuite.signe1.Text = ":"

            End If

            ' Row 2 exists only if the right neighbour matched. It pairs that neighbour's
            ' left-edge number (chiffre3g) with this tile's right number (chiffre1d, 4), using the
            ' same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculsuite.chiffre3.Text = chiffre3g
                    calculsuite.chiffre4.Text = chiffre1d
                    calculsuite.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculsuite.chiffre3.Text = chiffre3g
                        calculsuite.chiffre4.Text = chiffre1d
                    Else
                        calculsuite.chiffre3.Text = chiffre1d
                        calculsuite.chiffre4.Text = chiffre3g
                    End If
                    calculsuite.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuite.chiffre3.Text = chiffre3g
                        calculsuite.chiffre4.Text = chiffre1d
                    Else
                        calculsuite.chiffre3.Text = chiffre1d
                        calculsuite.chiffre4.Text = chiffre3g
                    End If
                    calculsuite.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsuite.chiffre3.Text = chiffre3g
                        calculsuite.chiffre4.Text = chiffre1d
                    Else
                        calculsuite.chiffre3.Text = chiffre1d
                        calculsuite.chiffre4.Text = chiffre3g
                    End If
                    calculsuite.signe2.Text = ":"

                End If
            End If

            ' Row 3 exists only if the tile below matched. It pairs that tile's h-edge number
            ' (chiffre4h) with this tile's bottom number (chiffre1b, 9).
            If trh1 = 1 Then
                If operation = 1 Then

                    calculsuite.chiffre5.Text = chiffre4h
                    calculsuite.chiffre6.Text = chiffre1b
                    calculsuite.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculsuite.chiffre5.Text = chiffre4h
                        calculsuite.chiffre6.Text = chiffre1b
                    Else
                        calculsuite.chiffre5.Text = chiffre1b
                        calculsuite.chiffre6.Text = chiffre4h
                    End If
                    calculsuite.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuite.chiffre5.Text = chiffre4h
                        calculsuite.chiffre6.Text = chiffre1b
                    Else
                        calculsuite.chiffre5.Text = chiffre1b
                        calculsuite.chiffre6.Text = chiffre4h
                    End If
                    calculsuite.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculsuite.chiffre5.Text = chiffre4h
                        calculsuite.chiffre6.Text = chiffre1b
                    Else
                        calculsuite.chiffre5.Text = chiffre1b
                        calculsuite.chiffre6.Text = chiffre4h
                    End If
                    calculsuite.signe3.Text = ":"

                End If
            End If

            ' A missing neighbour turns its row into "/" placeholders and disables that row's
            ' result box, so only rows backed by a real edge contact can be answered.
            If trd1 = 0 Then

                calculsuite.chiffre3.Text = "/"
                calculsuite.chiffre4.Text = "/"
                calculsuite.resultat2.Text = "/"
                calculsuite.resultat2.Enabled = False

            End If
            If trh1 = 0 Then

                calculsuite.chiffre5.Text = "/"
                calculsuite.chiffre6.Text = "/"
                calculsuite.resultat3.Text = "/"
                calculsuite.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra rows are missing. A drop with just
            ' the anchor row therefore has no total to enter.
            If trd1 = 0 And trh1 = 0 Then

                calculsuite.total.Text = "/"
                calculsuite.total.Enabled = False

            End If
            ' When chiffremultiple is 1, the m labels of each row in use show nombrechiffre
            ' followed by " x". Labels for missing rows are left as they are.
            If chiffremultiple = 1 Then
                calculsuite.m1.Text = nombrechiffre & " x"
                calculsuite.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsuite.m3.Text = nombrechiffre & " x"
                    calculsuite.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsuite.m5.Text = nombrechiffre & " x"
                    calculsuite.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Strategy 2 runs only if strategy 1 found no anchor. It mirrors strategy 1 by placing the
        ' tile 30 px to the left of an anchor, matching against the anchor's g edge.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: anchor at Left 200 gives a target Left of 170. A tile
                                ' released at Left 165 gives 165 − 170 = −5, which is inside the
                                ' ±10 window.
                                If triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left - 30) <= 10 And triangle30_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffrage left this number in chiffreg, and it is kept
                                        ' as chiffre2g for row 1 of the strategy 2 form.
                                        chiffre2g = chiffreg

                                        triangle30_5.Top = ctrl.Top
                                        triangle30_5.Left = ctrl.Left - 30
                                        triangle30_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of-anchor path.
                                        gauche = 1

                                    Else

                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' After a strategy 2 snap, the neighbour that counts is the one exactly 30 px further
            ' left. Its d edge touches this tile's left side, and its number is stored in
            ' chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: a tile snapped at Left 170 matches a placed control
                                    ' at exactly Left 140 on the same Top.
                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next

            End If


            ' The below-neighbour test is the same as in strategy 1 and writes the same shared
            ' chiffre4h, this time setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap check as after strategy 1. It must run before the form opens, so that a
            ' stacked tile returns home instead of producing an exercise.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then



                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_5" Then


                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' The strategy 2 form mirrors the strategy 1 pairing. Row 1 puts the anchor's
            ' left-edge number (chiffre2g) against this tile's right number (chiffre1d). Row 2
            ' puts the left neighbour's d number (chiffre3d) against this tile's left number
            ' (chiffre1g).
            If trg2 = 1 Then

                Dim calculsuite2 As New calculseul()
                calculsuite2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calculsuite2.chiffre1.Text = chiffre2g
                    calculsuite2.chiffre2.Text = chiffre1d
                    calculsuite2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculsuite2.chiffre1.Text = chiffre2g
                        calculsuite2.chiffre2.Text = chiffre1d
                    Else
                        calculsuite2.chiffre1.Text = chiffre1d
                        calculsuite2.chiffre2.Text = chiffre2g
                    End If
                    calculsuite2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuite2.chiffre1.Text = chiffre2g
                        calculsuite2.chiffre2.Text = chiffre1d
                    Else
                        calculsuite2.chiffre1.Text = chiffre1d
                        calculsuite2.chiffre2.Text = chiffre2g
                    End If
                    calculsuite2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsuite2.chiffre1.Text = chiffre2g
                        calculsuite2.chiffre2.Text = chiffre1d
                    Else
                        calculsuite2.chiffre1.Text = chiffre1d
                        calculsuite2.chiffre2.Text = chiffre2g
                    End If
                    calculsuite2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculsuite2.chiffre3.Text = chiffre3d
                        calculsuite2.chiffre4.Text = chiffre1g
                        calculsuite2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculsuite2.chiffre3.Text = chiffre3d
                            calculsuite2.chiffre4.Text = chiffre1g
                        Else
                            calculsuite2.chiffre3.Text = chiffre1g
                            calculsuite2.chiffre4.Text = chiffre3d
                        End If
                        calculsuite2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuite2.chiffre3.Text = chiffre3d
                            calculsuite2.chiffre4.Text = chiffre1g
                        Else
                            calculsuite2.chiffre3.Text = chiffre1g
                            calculsuite2.chiffre4.Text = chiffre3d
                        End If

                        calculsuite2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsuite2.chiffre3.Text = chiffre3d
                            calculsuite2.chiffre4.Text = chiffre1g
                        Else
                            calculsuite2.chiffre3.Text = chiffre1g
                            calculsuite2.chiffre4.Text = chiffre3d
                        End If
                        calculsuite2.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculsuite2.chiffre5.Text = chiffre4h
                        calculsuite2.chiffre6.Text = chiffre1b
                        calculsuite2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculsuite2.chiffre5.Text = chiffre4h
                            calculsuite2.chiffre6.Text = chiffre1b
                        Else
                            calculsuite2.chiffre5.Text = chiffre1b
                            calculsuite2.chiffre6.Text = chiffre4h
                        End If
                        calculsuite2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuite2.chiffre5.Text = chiffre4h
                            calculsuite2.chiffre6.Text = chiffre1b
                        Else
                            calculsuite2.chiffre5.Text = chiffre1b
                            calculsuite2.chiffre6.Text = chiffre4h
                        End If

                        calculsuite2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsuite2.chiffre5.Text = chiffre4h
                            calculsuite2.chiffre6.Text = chiffre1b
                        Else
                            calculsuite2.chiffre5.Text = chiffre1b
                            calculsuite2.chiffre6.Text = chiffre4h
                        End If


                        calculsuite2.signe3.Text = ":"

                    End If
                End If

                ' Same placeholder rules as the strategy 1 form, keyed on trd2 and trh2.
                If trd2 = 0 Then

                    calculsuite2.chiffre3.Text = "/"
                    calculsuite2.chiffre4.Text = "/"
                    calculsuite2.resultat2.Text = "/"
                    calculsuite2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calculsuite2.chiffre5.Text = "/"
                    calculsuite2.chiffre6.Text = "/"
                    calculsuite2.resultat3.Text = "/"
                    calculsuite2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    calculsuite2.total.Text = "/"
                    calculsuite2.total.Enabled = False

                End If
                ' Same row labelling as for the first form, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculsuite2.m1.Text = nombrechiffre & " x"
                    calculsuite2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsuite2.m3.Text = nombrechiffre & " x"
                        calculsuite2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsuite2.m5.Text = nombrechiffre & " x"
                        calculsuite2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Strategy 3 runs only when neither side placement snapped. It places the tile 53 px above
        ' an anchor, matching against the anchor's h edge, which touches this tile's bottom.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Adding 53 turns the offset into the distance from the target
                                ' Top. Example: anchor at Top 300 gives a target of 247. A tile at
                                ' Top 250 gives 250 − 300 + 53 = 3, and with Left within ±10 it
                                ' snaps.
                                If triangle30_5.Top - ctrl.Top + 53 <= 10 And triangle30_5.Top - ctrl.Top + 53 >= -10 And triangle30_5.Left - ctrl.Left <= 10 And triangle30_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping to exactly 53 px above the anchor lets the side
                                        ' checks below compare positions with strict equality.
                                        triangle30_5.Top = ctrl.Top - 53
                                        triangle30_5.Left = ctrl.Left
                                        triangle30_5.Enabled = False

                                        trg3 = 1


                                    Else

                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' The left neighbour (exactly 30 px left, same Top) is read through its d edge into
            ' chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The right neighbour (exactly 30 px right, same Top) is read through its g edge into
            ' chiffre3g. It sets the same trd3 flag as the left-neighbour check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle30_5.Left + 30 = ctrl3.Left And triangle30_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' Overlap check for strategy 3, with the same exact-position rule and rollback as
            ' before.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then



                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_5" Then


                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' The strategy 3 form's row 1 pairs the anchor's h-edge number (chiffre2h) with this
            ' tile's bottom number (chiffre1b, 9). Row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then


                Dim calculsuite3 As New calculseul()
                calculsuite3.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then

                    calculsuite3.chiffre1.Text = chiffre2h
                    calculsuite3.chiffre2.Text = chiffre1b
                    calculsuite3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculsuite3.chiffre1.Text = chiffre2h
                        calculsuite3.chiffre2.Text = chiffre1b
                    Else
                        calculsuite3.chiffre1.Text = chiffre1b
                        calculsuite3.chiffre2.Text = chiffre2h
                    End If
                    calculsuite3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsuite3.chiffre1.Text = chiffre2h
                        calculsuite3.chiffre2.Text = chiffre1b
                    Else
                        calculsuite3.chiffre1.Text = chiffre1b
                        calculsuite3.chiffre2.Text = chiffre2h
                    End If
                    calculsuite3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculsuite3.chiffre1.Text = chiffre2h
                        calculsuite3.chiffre2.Text = chiffre1b
                    Else
                        calculsuite3.chiffre1.Text = chiffre1b
                        calculsuite3.chiffre2.Text = chiffre2h
                    End If
                    calculsuite3.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculsuite3.chiffre3.Text = chiffre3d
                        calculsuite3.chiffre4.Text = chiffre1g
                        calculsuite3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculsuite3.chiffre3.Text = chiffre3d
                            calculsuite3.chiffre4.Text = chiffre1g
                        Else
                            calculsuite3.chiffre3.Text = chiffre1g
                            calculsuite3.chiffre4.Text = chiffre3d
                        End If
                        calculsuite3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuite3.chiffre3.Text = chiffre3d
                            calculsuite3.chiffre4.Text = chiffre1g
                        Else
                            calculsuite3.chiffre3.Text = chiffre1g
                            calculsuite3.chiffre4.Text = chiffre3d
                        End If

                        calculsuite3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsuite3.chiffre3.Text = chiffre3d
                            calculsuite3.chiffre4.Text = chiffre1g
                        Else
                            calculsuite3.chiffre3.Text = chiffre1g
                            calculsuite3.chiffre4.Text = chiffre3d
                        End If

                        calculsuite3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculsuite3.chiffre5.Text = chiffre4h
                        calculsuite3.chiffre6.Text = chiffre1b
                        calculsuite3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculsuite3.chiffre5.Text = chiffre4h
                            calculsuite3.chiffre6.Text = chiffre1b
                        Else
                            calculsuite3.chiffre5.Text = chiffre1b
                            calculsuite3.chiffre6.Text = chiffre4h
                        End If
                        calculsuite3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsuite3.chiffre5.Text = chiffre4h
                            calculsuite3.chiffre6.Text = chiffre1b
                        Else
                            calculsuite3.chiffre5.Text = chiffre1b
                            calculsuite3.chiffre6.Text = chiffre4h
                        End If

                        calculsuite3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculsuite3.chiffre5.Text = chiffre4h
                            calculsuite3.chiffre6.Text = chiffre1b
                        Else
                            calculsuite3.chiffre5.Text = chiffre1b
                            calculsuite3.chiffre6.Text = chiffre4h
                        End If


                        calculsuite3.signe3.Text = ":"

                    End If

                End If

                ' Rows whose flag is still 0 get "/" placeholders and a disabled result box, as in
                ' the other two forms.
                If trd3 = 0 Then

                    calculsuite3.chiffre3.Text = "/"
                    calculsuite3.chiffre4.Text = "/"
                    calculsuite3.resultat2.Text = "/"
                    calculsuite3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    calculsuite3.chiffre5.Text = "/"
                    calculsuite3.chiffre6.Text = "/"
                    calculsuite3.resultat3.Text = "/"
                    calculsuite3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    calculsuite3.total.Text = "/"
                    calculsuite3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculsuite3.m1.Text = nombrechiffre & " x"
                    calculsuite3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsuite3.m3.Text = nombrechiffre & " x"
                        calculsuite3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculsuite3.m5.Text = nombrechiffre & " x"
                        calculsuite3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Only drops that reach this point count. Any mismatch or overlap exited earlier, and
        ' whichever strategy snapped, one drop adds exactly one to compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No strategy found an anchor, so the tile goes back to triangle30_2's position. Enabled
        ' is left alone here because no snap disabled it during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_5.Top = triangle30_2.Top
            triangle30_5.Left = triangle30_2.Left
        End If
    End Sub
End Class
