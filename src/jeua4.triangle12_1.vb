' Handles a mouse release on triangle12_1, either swapping it for triangle12_2 on a right-click or
' snapping it beside or above an already placed triangle on Panel1. Three placements are tried in
' order, each only if the earlier ones found no anchor: right of an anchor, left of an anchor,
' then above one. Every edge check first sets couleur1 or chiffre, calls couleur_triangle or
' chiffrage, and then reads couleur or chiffred, chiffreg or chiffreh. A colour mismatch or an
' overlap sends the piece back to triangle12_2's position. A successful snap opens a calculseul
' form with one arithmetic row per touching edge and increments compteurtriangle.
Imports AxTransPicture
Imports System.Math

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle12_1. The flags trg1 to trh3 record which edges
    ''' matched during this call and decide which of the three calculseul setups runs. A piece
    ''' counts as placed when Enabled is False, both for this piece after it snaps and for the other
    ''' pieces it is checked against.
    ''' </summary>
    Private Sub triangle12_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_1.MouseUpEvent


        ' The right button swaps the piece for triangle12_2. This block returns, so the snapping
        ' below does not run for triangle12_1 after a right-click.
        If e.button = 2 Then
            triangle12_1.Visible = False
            triangle12_2.Visible = True
            triangle12_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag. Any other button apart from the right
        ' one handled above still falls through to the snapping logic.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they are cleared on entry. Values left
        ' over from the previous drop would otherwise skip a pass or fill rows of the calculation
        ' form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers of this piece. chiffre1g is paired with the anchor to its
        ' left, chiffre1d with a piece to its right and chiffre1b with the piece directly below it
        ' in the calculation rows.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        ' In the first pass the piece looks for a placed even-numbered triangle (suffixes _2, _4
        ' and _6 of triangles 1 to 61) whose right side it was dropped against. Each of the 183
        ' candidate names is compared with every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, meaning already placed, and its top must lie
                        ' more than one triangle1_1 height above socle1's top. The later neighbour
                        ' checks do not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d". The colour of that edge is read back
                            ' from couleur after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels on each axis around the spot 30
                            ' pixels right of the anchor. For example, with the anchor at Left 100
                            ' and Top 200, a drop at Left 137 and Top 204 gives offsets of 7 and
                            ' 4, both within ±10, so the piece snaps to Left 130, Top 200.
                            If triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10 And triangle12_1.Left - (ctrl.Left + 30) <= 10 And triangle12_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's edge must have colour code 1 or 4. Any other code
                                ' rejects the drop at once, even if another anchor later in the
                                ' scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is given the same coul name in chiffre and leaves
                                    ' the anchor's number in chiffred. It is kept as the first
                                    ' operand of row 1.
                                    chiffre2d = chiffred

                                    ' The piece is placed at the exact snap position rather than
                                    ' where it was dropped, so the neighbour tests below can use
                                    ' plain equality of Left and Top.
                                    triangle12_1.Top = ctrl.Top
                                    triangle12_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which makes it an
                                    ' anchor for later drops. The scan continues from the new
                                    ' position, so a further anchor within tolerance can move the
                                    ' piece again.
                                    triangle12_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the piece to triangle12_2's position,
                                    ' the rest spot used by every rejection in this handler. It
                                    ' then leaves before any form is shown or the counter changes.
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, any placed even triangle exactly 30 pixels to the right must show colour 3
        ' or 4 on its "g" edge. A match stores its number in chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because placed pieces sit on snapped
                                ' positions. A piece off by even one pixel is not treated as a
                                ' neighbour and leaves its row blank.
                                If triangle12_1.Left + 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with the right-hand piece undoes the snap. The
                                        ' piece goes back to rest and is enabled again, which
                                        ' removes its placed mark.
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, any placed even triangle exactly 53 pixels below, with the same Left, must show
        ' colour 2 or 4 on its "h" edge. Its number goes to chiffre4h for row 3. Throughout this
        ' handler, 30 is the horizontal step between adjacent pieces and 53 the vertical one.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Top + 53 with an equal Left is the cell directly beneath this
                                ' piece.
                                If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The piece is checked for overlap with placed odd-numbered triangles (_1, _3 and _5).
        ' This also runs when nothing snapped, so a drop exactly onto a placed odd piece sends
        ' this one back too.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle12_1 is itself in the odd-numbered set, and after a snap it
                            ' is disabled at its own position. It has to be excluded by name, or
                            ' every snap would be rejected here.
                            If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                triangle12_1.Enabled = True
                                triangle12_1.Top = triangle12_2.Top
                                triangle12_1.Left = triangle12_2.Left
                                triangle12_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful snap opens a new calculseul form. Row 1 pairs the anchor with this
        ' piece, row 2 the side neighbour and row 3 the piece below. Rows without a neighbour are
        ' blanked further down.
        If trg1 = 1 Then
            Dim calcul As New calculseul

            calcul.Show()
            ' operation decides the sign shown in every row: 1 shows "+", 2 "-", 3 "x" and 4 ":".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater goes first. For example, chiffre2d = 2
                ' against chiffre1g = 1 is shown as 2 - 1. On a tie the Else branch puts chiffre1g
                ' first, which shows the same values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator and Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is always 1 or 2. Rnd = 0.3 gives Int(1.6) = 1 and Rnd = 0.7 gives
                ' Int(2.4) = 2. The result picks which factor of the product is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' ":" uses the same ordering as "-", with the operand that compares greater placed
                ' first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d. It follows
            ' the same ordering rules for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, again ordered by
            ' operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' An unused row shows "/" in its operands and result, and its result box is disabled,
            ' so only rows with a real neighbour take an answer.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When only row 1 is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operands get a nombrechiffre & " x" label, but only
            ' in rows that are in use.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If





        ' The second pass runs only when the first found no anchor. The piece is dropped against
        ' the left side of a placed even triangle and ends 30 pixels left of it, and that anchor's
        ' "g" edge must have colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 pixel tolerance is centred 30 pixels left of the
                                ' anchor. For example, an anchor at Left 100 accepts drops with
                                ' Left from 60 to 80, which snap to 70.
                                If triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10 And triangle12_1.Left - (ctrl.Left - 30) <= 10 And triangle12_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_1.Top = ctrl.Top
                                        triangle12_1.Left = ctrl.Left - 30
                                        triangle12_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-of-anchor
                                        ' placement.
                                        gauche = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The sides are reversed in this pass, because the anchor is now on the right. Row 2
            ' checks a placed piece exactly 30 pixels to the left, whose "d" edge must have colour
            ' 1 or 4, and stores its number in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' As in the first pass, only an exact match of Left - 30 and
                                    ' Top counts.
                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a lower neighbour matches the first pass and writes chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because this pass may have moved the piece onto a
            ' placed odd triangle.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second form mirrors the first with the sides swapped. Row 1 is the anchor's
            ' chiffre2g against chiffre1d, row 2 is chiffre3d against chiffre1g, and row 3 is
            ' chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul

                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, for "-" the operand that compares greater is shown first.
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
                ' Unused rows are blanked according to trd2 and trh2, exactly as in the first
                ' form.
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


        ' The third pass runs only when neither side placement snapped. The piece is dropped on
        ' top of a placed even triangle and ends 53 pixels above it with the same Left, and the
        ' anchor's "h" edge must have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance is checked around the spot 53 pixels above the
                                ' anchor. With the anchor at Top 200, the value Top - 200 + 53
                                ' must lie within ±10, so drops with Top from 137 to 157 snap to
                                ' Top 147.
                                If triangle12_1.Top - ctrl.Top + 53 <= 10 And triangle12_1.Top - ctrl.Top + 53 >= -10 And triangle12_1.Left - ctrl.Left <= 10 And triangle12_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 pixels above the anchor,
                                        ' keeps the anchor's Left and is marked as placed.
                                        triangle12_1.Top = ctrl.Top - 53
                                        triangle12_1.Left = ctrl.Left
                                        triangle12_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the piece sits above its anchor, a placed piece exactly 30 pixels to its left
            ' must show colour 1 or 4 on its "d" edge. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels to the right must show colour 3 or 4 on its "g"
            ' edge. A match stores chiffre3g and sets trd3, the same flag as the left-side check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_1.Left + 30 = ctrl3.Left And triangle12_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the position set by this pass.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the third form, row 1 is the lower anchor's chiffre2h against chiffre1b. When
            ' trd3 is set, row 2 shows chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul

                calcul3.Show()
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
                ' Unused rows are blanked according to trd3 and trh3, as in the other two forms.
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

        ' At most one of trg1, trg2 and trg3 can be 1, because each pass runs only when the
        ' earlier ones failed. Each drop that snaps therefore adds exactly one to
        ' compteurtriangle, which is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no pass snapped, the piece returns to triangle12_2's position. Rejections inside
        ' the passes have already moved it back and left through Exit Sub before reaching this
        ' point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_1.Top = triangle12_2.Top
            triangle12_1.Left = triangle12_2.Left
        End If
    End Sub
End Class
