' Handles the release of the triangle28_1 tile. After the drop it tries to snap the tile next to
' or above a tile that is already placed, and checks that each pair of touching sides carries an
' accepted couleur code. When the placement succeeds, it opens a calculseul form with one
' arithmetic exercise for each side that touches. Three placements are tried in a fixed order: to
' the right of a placed tile, then to its left, then above it. Each later attempt runs only if the
' earlier ones set no trg flag. Every attempt finds tiles by building names and scanning Panel1's
' controls. It passes names to couleur_triangle and chiffrage through the shared fields couleur1
' and chiffre, and records contacts in the trg/trd/trh flags that the form-building steps read. A
' colour mismatch or an overlap sends the tile back to triangle28_2's position and ends the
' handler; a successful drop increments compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle28_1. Apart from e, everything it reads or writes
    ''' is form-level state: the flags, the chiffre values, couleur, mul, gauche and
    ''' compteurtriangle. Each release therefore overwrites whatever the previous drop left in them.
    ''' </summary>
    Private Sub triangle28_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_1.MouseUpEvent

        ' A right click hides this tile and shows triangle28_2 in its place. The rest of the handler
        ' does not run; triangle28_2's position is the return point used throughout.
        If e.button = 2 Then
            triangle28_1.Visible = False
            triangle28_2.Visible = True
            ' BringToFront raises triangle28_2 above the other controls in its container, so tiles
            ' placed nearby cannot hide it.
            triangle28_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. Any other button except 2 still falls through to the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False


        End If


        ' The flags are cleared on every release so that a previous drop cannot make this one look
        ' connected. The trg flags record the main placement of each attempt; the trd and trh
        ' flags record the extra side and bottom contacts found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this tile's own sides, with suffixes g, d and b. Each
        ' exercise pairs one of them with the value read from the neighbouring side it touches,
        ' for example chiffre1g with the d value of the tile on its left.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 8

        'par case

        '1
        For a = 1 To 61
            ' Only names whose second number is even (2, 4, 6) are taken as neighbours here; the
            ' odd ones are used later for the overlap test. With a running from 1 to 61, that is
            ' up to 183 names, each compared against every control in Panel1.
            For b = 2 To 6 Step 2


                triangle = "triangle" & a & "_" & b
                ' A name is matched by scanning the whole collection, so a name with no control in
                ' Panel1 is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile that is already fixed in place; this
                        ' handler disables triangle28_1 itself when it snaps. The Top limit keeps
                        ' only tiles that sit higher than socle1's top minus one tile height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' "triangle5_4" becomes "coul5_4d"; the 12 is only a maximum length.
                            ' The name is stored in couleur1 before couleur_triangle runs, and
                            ' couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' This is the snap window. It accepts a tile lying within 10 pixels,
                            ' in either direction, of the spot 30 pixels right of ctrl at the same
                            ' height. Example: ctrl at Left 100, Top 200 and a drop at Left 137,
                            ' Top 195 give 137 - 130 = 7 and 195 - 200 = -5. Both are in range, so
                            ' the tile moves to Left 130, Top 200.
                            If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left + 30) <= 10 And triangle28_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d side of the tile on the left must carry couleur 2 or 4;
                                ' any other value rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre receives the same name, and chiffred, read right
                                    ' after chiffrage runs, is kept as chiffre2d, the left operand
                                    ' of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_1.Top = ctrl.Top
                                    triangle28_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test the scans apply to every other tile. The loops keep
                                    ' going after a match, so later controls are checked against
                                    ' the tile's new, snapped position.
                                    triangle28_1.Enabled = False
                                    ' Setting trg1 lets the side and bottom scans run and skips
                                    ' the second and third attempts.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the tile back where triangle28_2 sits
                                    ' and stops there. No form is shown and the counter does not
                                    ' change.
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If





                    End If
                Next
            Next


        Next

        ' Once the tile is placed, further contacts are searched at exact offsets with no 10-pixel
        ' window, because its position now comes from the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first scan, this one does not apply the socle1 height
                            ' limit.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' Only an exact match counts: a placed tile whose Left is 30
                                ' greater, at the same Top, which is the tile to its right. With
                                ' this tile at Left 130, only a tile at Left 160 matches.
                                If triangle28_1.Left + 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then


                                    ' That tile's g side must carry couleur 3 or 4; its value is
                                    ' kept in chiffre3g for row 2.
                                    If couleur = 3 Or couleur = 4 Then 'g
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here also re-enables the tile, undoing the
                                        ' Enabled = False set by the snap, so the tile can be
                                        ' picked up again.
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If


                    Next
                Next
            Next
        End If

        'trh1
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2


                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()


                                ' Only a placed tile exactly 53 pixels lower at the same Left
                                ' matches. With this tile at Top 200, only Top 253 counts.
                                If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then


                                    ' The lower tile's h side must carry couleur 1 or 4; its value
                                    ' becomes chiffre4h for row 3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If


                    Next
                Next
            Next
        End If

        'trg

        For h = 1 To 61
            ' This is the overlap test over the odd-numbered names: a disabled tile at exactly the
            ' same Top and Left means the spot is taken. triangle28_1 is odd-numbered itself and
            ' disabled once snapped, which is why its own name is excluded.
            For i = 1 To 5 Step 2


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' Any overlap sends the tile back to triangle28_2's position, enabled,
                            ' before any form is opened or the counter changes.
                            If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_1" Then
                                triangle28_1.Enabled = True

                                triangle28_1.Top = triangle28_2.Top
                                triangle28_1.Left = triangle28_2.Left
                                triangle28_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If


                Next
            Next
        Next

        '===============================================================calcul================================================================
        '=============================================================================================================================================
        '=================================================================================================================================
        If trg1 = 1 Then
            ' One calculseul form is created per successful drop. It is shown first and filled
            ' afterwards. Rows 1, 2 and 3 stand for the contacts recorded in trg1, trd1 and trh1.
            Dim formcalc As New calculseul
            formcalc.Show()

            ' operation selects the sign used in every row: 1 adds, 2 subtracts, 3 multiplies and
            ' 4 divides (shown as ":"). Row 1 pairs the left tile's chiffre2d with this tile's
            ' chiffre1g.
            If operation = 1 Then
                formcalc.chiffre1.Text = chiffre2d
                formcalc.chiffre2.Text = chiffre1g
                formcalc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the result is not negative. For
                ' example, chiffre2d 3 and chiffre1g 7 produce "7 - 3".
                If chiffre2d > chiffre1g Then
                    formcalc.chiffre1.Text = chiffre2d
                    formcalc.chiffre2.Text = chiffre1g
                Else
                    formcalc.chiffre1.Text = chiffre1g
                    formcalc.chiffre2.Text = chiffre2d
                End If
                formcalc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with roughly equal odds. For example, Rnd 0.7 gives 2.4, so mul is 2 and
                ' the operands are swapped. Randomize reseeds from the system timer before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    formcalc.chiffre1.Text = chiffre2d
                    formcalc.chiffre2.Text = chiffre1g
                Else
                    formcalc.chiffre1.Text = chiffre1g
                    formcalc.chiffre2.Text = chiffre2d
                End If
                formcalc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    formcalc.chiffre1.Text = chiffre2d
                    formcalc.chiffre2.Text = chiffre1g
                Else
                    formcalc.chiffre1.Text = chiffre1g
                    formcalc.chiffre2.Text = chiffre2d
                End If
                formcalc.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand contact was found. It pairs that tile's
            ' chiffre3g with this tile's chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    formcalc.chiffre3.Text = chiffre3g
                    formcalc.chiffre4.Text = chiffre1d
                    formcalc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formcalc.chiffre3.Text = chiffre3g
                        formcalc.chiffre4.Text = chiffre1d
                    Else
                        formcalc.chiffre3.Text = chiffre1d
                        formcalc.chiffre4.Text = chiffre3g
                    End If
                    formcalc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own mul, so the operand order can differ from row to row
                    ' in the same form.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalc.chiffre3.Text = chiffre3g
                        formcalc.chiffre4.Text = chiffre1d
                    Else
                        formcalc.chiffre3.Text = chiffre1d
                        formcalc.chiffre4.Text = chiffre3g
                    End If
                    formcalc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formcalc.chiffre3.Text = chiffre3g
                        formcalc.chiffre4.Text = chiffre1d
                    Else
                        formcalc.chiffre3.Text = chiffre1d
                        formcalc.chiffre4.Text = chiffre3g
                    End If
                    formcalc.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower tile's chiffre4h with this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    formcalc.chiffre5.Text = chiffre4h
                    formcalc.chiffre6.Text = chiffre1b
                    formcalc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        formcalc.chiffre5.Text = chiffre4h
                        formcalc.chiffre6.Text = chiffre1b
                    Else
                        formcalc.chiffre5.Text = chiffre1b
                        formcalc.chiffre6.Text = chiffre4h
                    End If
                    formcalc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalc.chiffre5.Text = chiffre4h
                        formcalc.chiffre6.Text = chiffre1b
                    Else
                        formcalc.chiffre5.Text = chiffre1b
                        formcalc.chiffre6.Text = chiffre4h
                    End If
                    formcalc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        formcalc.chiffre5.Text = chiffre4h
                        formcalc.chiffre6.Text = chiffre1b
                    Else
                        formcalc.chiffre5.Text = chiffre1b
                        formcalc.chiffre6.Text = chiffre4h
                    End If
                    formcalc.signe3.Text = ":"
                End If
            End If

            ' A missing contact fills its row with "/" and disables its answer box, so only rows
            ' with a real contact can be answered.
            If trd1 = 0 Then

                formcalc.chiffre3.Text = "/"
                formcalc.chiffre4.Text = "/"
                formcalc.resultat2.Text = "/"
                formcalc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                formcalc.chiffre5.Text = "/"
                formcalc.chiffre6.Text = "/"
                formcalc.resultat3.Text = "/"
                formcalc.resultat3.Enabled = False
            End If
            ' With neither extra contact there is nothing to total, so the total box is blanked
            ' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                formcalc.total.Text = "/"
                formcalc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row shows nombrechiffre followed by " x"
            ' beside both operands. Rows holding "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                formcalc.m1.Text = nombrechiffre & " x"
                formcalc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formcalc.m3.Text = nombrechiffre & " x"
                    formcalc.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    formcalc.m5.Text = nombrechiffre & " x"
                    formcalc.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If
        ' The second attempt runs only when the first found nothing to snap beside. This time the
        ' tile is meant to sit 30 pixels to the left of a placed tile.
        If trg1 = 0 Then
            '================================================trg2 =1=============================================
            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the placed tile touches with its g side, so the name ends
                                ' in "g" and the colour must be 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' The window is centred on ctrl.Left - 30. With ctrl at Left 100,
                                ' Top 200, a drop at Left 65 gives 65 - 70 = -5, which is
                                ' accepted, and the tile snaps to Left 70, Top 200.
                                If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left - 30) <= 10 And triangle28_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_1.Top = ctrl.Top
                                        triangle28_1.Left = ctrl.Left - 30
                                        triangle28_1.Enabled = False
                                        ' gauche is set only on this path, and this handler never
                                        ' resets it.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a mismatch sends the tile back
                                        ' and ends the handler with nothing counted.
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If





                        End If
                    Next
                Next


            Next

            ' After a left-side snap, the extra side contact lies on the other side: a placed tile
            ' exactly 30 pixels further left. Its d side must carry couleur 2 or 4, and its value
            ' goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then 'd


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If


                        Next
                    Next
                Next
            End If

            'trh2
            If trg2 = 1 Then
                ' This is the same bottom check as in the first attempt; it writes chiffre4h and
                ' trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If


                        Next
                    Next
                Next
            End If

            'trg
            For h = 1 To 61
                ' The overlap test runs here even when trg2 stayed 0; in that case the tile is
                ' still at its drop position.
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_1" Then
                                    triangle28_1.Enabled = True

                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If


                    Next
                Next
            Next

            If trg2 = 1 Then
                ' The form is built as in the first attempt, but the pairs are swapped. Row 1 is
                ' the right-hand tile's chiffre2g against chiffre1d, and row 2 is the left-hand
                ' tile's chiffre3d against chiffre1g.
                Dim formcalc As New calculseul
                formcalc.Show()
                If operation = 1 Then
                    formcalc.chiffre1.Text = chiffre2g
                    formcalc.chiffre2.Text = chiffre1d
                    formcalc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formcalc.chiffre1.Text = chiffre2g
                        formcalc.chiffre2.Text = chiffre1d
                    Else
                        formcalc.chiffre1.Text = chiffre1d
                        formcalc.chiffre2.Text = chiffre2g
                    End If
                    formcalc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As before, mul decides whether the neighbour's value or this tile's value is
                    ' written first in the product.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        formcalc.chiffre1.Text = chiffre2g
                        formcalc.chiffre2.Text = chiffre1d
                    Else
                        formcalc.chiffre1.Text = chiffre1d
                        formcalc.chiffre2.Text = chiffre2g
                    End If
                    formcalc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formcalc.chiffre1.Text = chiffre2g
                        formcalc.chiffre2.Text = chiffre1d
                    Else
                        formcalc.chiffre1.Text = chiffre1d
                        formcalc.chiffre2.Text = chiffre2g
                    End If
                    formcalc.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        formcalc.chiffre3.Text = chiffre3d
                        formcalc.chiffre4.Text = chiffre1g
                        formcalc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is the same pairing of chiffre4h with chiffre1b, guarded here by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        formcalc.chiffre5.Text = chiffre4h
                        formcalc.chiffre6.Text = chiffre1b
                        formcalc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = ":"
                    End If
                End If

                ' Blanking and disabling follow trd2 and trh2 exactly as they followed trd1 and
                ' trh1.
                If trd2 = 0 Then

                    formcalc.chiffre3.Text = "/"
                    formcalc.chiffre4.Text = "/"
                    formcalc.resultat2.Text = "/"
                    formcalc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    formcalc.chiffre5.Text = "/"
                    formcalc.chiffre6.Text = "/"
                    formcalc.resultat3.Text = "/"
                    formcalc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formcalc.total.Text = "/"
                    formcalc.total.Enabled = False
                End If
                ' The nombrechiffre labels are again applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    formcalc.m1.Text = nombrechiffre & " x"
                    formcalc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formcalc.m3.Text = nombrechiffre & " x"
                        formcalc.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        formcalc.m5.Text = nombrechiffre & " x"
                        formcalc.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If
        '=================================================trg3=1========================================================
        If trg1 = 0 And trg2 = 0 Then


            ' The third attempt runs only when neither side placement worked. Here the tile is
            ' meant to sit directly above a placed tile, touching that tile's h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()


                                ' The condition Top - ctrl.Top + 53 within 10 means the tile sits
                                ' about 53 pixels above ctrl, with Left within 10. With ctrl at
                                ' Top 300, Left 100, a drop at Top 250 gives 250 - 300 + 53 = 3,
                                ' which is accepted, and the tile snaps to Top 247, Left 100.
                                If triangle28_1.Top - ctrl.Top + 53 <= 10 And triangle28_1.Top - ctrl.Top + 53 >= -10 And triangle28_1.Left - ctrl.Left <= 10 And triangle28_1.Left - ctrl.Left >= -10 Then
                                    ' The lower tile's h side must carry couleur 1 or 4; its value
                                    ' becomes chiffre2h for row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle28_1.Top = ctrl.Top - 53
                                        triangle28_1.Left = ctrl.Left
                                        triangle28_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If





                        End If
                    Next
                Next


            Next

            ' After an above-placement, side contacts are searched on both sides. The first scan
            ' looks for a tile exactly 30 pixels to the left, checked on its d side (couleur 2 or
            ' 4), and stores its value in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then 'd
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()


                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If


                        Next
                    Next
                Next
            End If

            ' The second scan looks for a tile exactly 30 pixels to the right, checked on its g
            ' side (couleur 3 or 4), and stores its value in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()


                                    If triangle28_1.Left + 30 = ctrl3.Left And triangle28_1.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then 'g
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If


                        Next
                    Next
                Next
            End If

            'trg
            For h = 1 To 61
                ' The overlap test is repeated with the same early return.
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_1" Then
                                    triangle28_1.Enabled = True

                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If


                    Next
                Next
            Next
            'end trg

            If trg3 = 1 Then
                ' Row 1 pairs the lower tile's chiffre2h with this tile's chiffre1b. When trd3 is
                ' set, row 2 is built from chiffre3d and chiffre1g.
                Dim formcalc As New calculseul
                formcalc.Show()
                If operation = 1 Then
                    formcalc.chiffre1.Text = chiffre2h
                    formcalc.chiffre2.Text = chiffre1b
                    formcalc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        formcalc.chiffre1.Text = chiffre2h
                        formcalc.chiffre2.Text = chiffre1b
                    Else
                        formcalc.chiffre1.Text = chiffre1b
                        formcalc.chiffre2.Text = chiffre2h
                    End If
                    formcalc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formcalc.chiffre1.Text = chiffre2h
                        formcalc.chiffre2.Text = chiffre1b
                    Else
                        formcalc.chiffre1.Text = chiffre1b
                        formcalc.chiffre2.Text = chiffre2h
                    End If
                    formcalc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        formcalc.chiffre1.Text = chiffre2h
                        formcalc.chiffre2.Text = chiffre1b
                    Else
                        formcalc.chiffre1.Text = chiffre1b
                        formcalc.chiffre2.Text = chiffre2h
                    End If
                    formcalc.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        formcalc.chiffre3.Text = chiffre3d
                        formcalc.chiffre4.Text = chiffre1g
                        formcalc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalc.chiffre3.Text = chiffre3d
                            formcalc.chiffre4.Text = chiffre1g
                        Else
                            formcalc.chiffre3.Text = chiffre1g
                            formcalc.chiffre4.Text = chiffre3d
                        End If
                        formcalc.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        formcalc.chiffre5.Text = chiffre4h
                        formcalc.chiffre6.Text = chiffre1b
                        formcalc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formcalc.chiffre5.Text = chiffre4h
                            formcalc.chiffre6.Text = chiffre1b
                        Else
                            formcalc.chiffre5.Text = chiffre1b
                            formcalc.chiffre6.Text = chiffre4h
                        End If
                        formcalc.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then

                    formcalc.chiffre3.Text = "/"
                    formcalc.chiffre4.Text = "/"
                    formcalc.resultat2.Text = "/"
                    formcalc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    formcalc.chiffre5.Text = "/"
                    formcalc.chiffre6.Text = "/"
                    formcalc.resultat3.Text = "/"
                    formcalc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formcalc.total.Text = "/"
                    formcalc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    formcalc.m1.Text = nombrechiffre & " x"
                    formcalc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formcalc.m3.Text = nombrechiffre & " x"
                        formcalc.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        formcalc.m5.Text = nombrechiffre & " x"
                        formcalc.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        '==============================================================================================================================
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Only a successful placement in one of the three attempts counts: compteurtriangle
            ' increases by one and is shown in the compteur label.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Reaching this point with no flag set means no attempt found a neighbour; colour
        ' mismatches and overlaps have already left the handler earlier. The tile was never
        ' disabled in this case and simply returns to triangle28_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_1.Top = triangle28_2.Top
            triangle28_1.Left = triangle28_2.Left
        End If
    End Sub


End Class
