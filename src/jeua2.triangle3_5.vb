' Handles the mouse-up that ends a drag of the triangle3_5 tile on Panel1. It tries to snap the
' tile next to an already placed tile, checks that the touching edges have compatible colours, and
' then opens a calculseul form with one arithmetic exercise per touching edge. Three placement
' modes are tried in turn: anchor tile to the left, anchor tile to the right, then anchor tile
' below. Each later mode runs only while the earlier modes' flags are still 0, so at most one mode
' places the tile per drop. Colours and numbers come from couleur_triangle and chiffrage, steered
' through the shared couleur1 and chiffre keys and read back from couleur and chiffreg, chiffred
' or chiffreh. A rejection puts the tile back on triangle3_2's position and leaves early, while a
' successful placement bumps the counter shown in compteur.
Partial Public Class jeua2
    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right one. Any other button value skips both
    ''' special cases and still runs the full placement logic below.
    ''' </summary>
    Private Sub triangle3_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_5.MouseUpEvent


        ' A right click swaps this tile for triangle3_6. It ends the handler, so the placement
        ' checks below do not run.
        If e.button = 2 Then
            Me.triangle3_5.Visible = False
            Me.triangle3_6.Visible = True
            triangle3_6.BringToFront()
            Return
        End If

        ' Clearing _mouseDown on a left release ends the drag state kept outside this handler, so
        ' later mouse moves no longer carry the tile.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields, not locals, so they must be zeroed on every drop or a
        ' previous drop's matches would leak into this one. trgN means an anchor was found, trdN a
        ' side neighbour and trhN a bottom neighbour, where N is the placement mode (1 = anchor on
        ' the left, 2 = anchor on the right, 3 = anchor below).
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        'triangle de dessous

        chiffre1g = 6
        ' With chiffre1g = 6 set just above, these are this tile's own edge numbers. 1g is the
        ' left edge, 1d the right edge and 1b the bottom edge, as shown by how the exercises below
        ' pair them with a neighbour's right, left and bottom values.
        chiffre1d = 1
        chiffre1b = 7

        ' Mode 1 scans 61 × 3 = 183 names (suffixes 2, 4 and 6 only). For each name it walks every
        ' control in Panel1, so the cost grows with the panel's control count times 183. Every
        ' search in this handler repeats this pattern.
        For a = 1 To 61

            For b = 2 To 6 Step 2


                ' "triangle" is 8 characters long, so Mid from position 9 returns the rest of the
                ' name. For triangle12_4 that is "12_4", which gives the key "coul12_4d"; the
                ' length 12 is only an upper bound and never cuts the suffix.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (already placed) tiles whose Top lies more than one
                        ' triangle1_1 height above socle1's Top can serve as anchors. The
                        ' neighbour and overlap searches further down do not apply this height
                        ' filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' couleur_triangle is called with couleur1 holding the anchor's
                            ' right-edge key, and the colour code it leaves in couleur is tested
                            ' below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted within ±10 px of the slot just right of the
                            ' anchor (anchor Left + 30, same Top). Example: anchor at Left 200,
                            ' Top 100; a drop at Left 236, Top 95 gives 236 − 230 = 6 and 95 − 100
                            ' = −5, both in range, so the tile snaps to Left 230, Top 100.
                            If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And
                            triangle3_5.Left - (ctrl.Left + 30) <= 10 And triangle3_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 2 or 4 on the anchor's right edge is accepted here. Code
                                ' 4 is accepted by every edge check in this handler, while 1, 2
                                ' and 3 each match only one side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre, and the anchor's
                                    ' right-edge number is then taken from chiffred.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    triangle3_5.Top = ctrl.Top
                                    triangle3_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test every search uses to find placed tiles. This is also
                                    ' why the overlap checks must exclude triangle3_5 by name.
                                    triangle3_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The first in-range anchor with a wrong colour, in scan
                                    ' order, ends the handler at once; no later candidate is
                                    ' considered. The tile goes back to wherever triangle3_2
                                    ' currently sits.
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    Return

                                End If

                            End If

                        End If
                    End If
                Next

            Next


        Next

        ' With the anchor found, this looks for a second placed tile directly to the right. That
        ' tile's left edge would touch this tile's right edge.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is enough here because the tile was just snapped
                                ' to the grid. Horizontal neighbours sit 30 px apart, as in the
                                ' anchor step.
                                If triangle3_5.Left + 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then

                                    ' The right neighbour's left edge must carry colour 1 or 4.
                                    ' Its number ends up in chiffre3g for the second exercise row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' Unlike the anchor-step rejection, the tile was already
                                        ' disabled by the snap, so it is re-enabled here to become
                                        ' draggable again before going back to triangle3_2's
                                        ' position.
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Return

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If


        'triangle de dessous

        If trg1 = 1 Then

            ' Looks for a placed tile one row down (Top + 53, same Left). Its top-edge key uses
            ' the suffix "h", and its value feeds the third exercise row.
            For f = 1 To 61

                For g = 2 To 6 Step 2


                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Vertical neighbours are 53 px apart. Example: a tile snapped to
                                ' Top 100 pairs with a placed tile at Top 153 in the same column.
                                If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then

                                    ' Colour 3 or 4 is required on the lower tile's "h" edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Return

                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' The overlap check scans the odd suffixes 1, 3 and 5, which are not covered by the
        ' searches above. It rejects the drop if any placed tile already occupies exactly this
        ' tile's Top and Left. It runs even when no anchor was found, in which case the tile has
        ' not moved.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle3_5 is itself an odd-suffix name and is disabled once
                            ' snapped, so without the name check it would always collide with
                            ' itself and every placement would be undone.
                            If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                triangle3_5.Enabled = True
                                triangle3_5.Top = triangle3_2.Top
                                triangle3_5.Left = triangle3_2.Left
                                triangle3_5.Enabled = True
                                Return

                            End If

                        End If
                    End If
                Next

            Next

        Next

        ' One new calculseul form is created and shown per successful mode-1 drop. Its fields are
        ' filled after Show, so earlier forms stay open as separate windows.
        If trg1 = 1 Then

            Dim jeuf As New calculseul


            jeuf.Show()

            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves chiffre1, chiffre2 and signe1 untouched. The first
            ' row pairs the anchor's right number (chiffre2d) with this tile's left number
            ' (chiffre1g).
            If operation = 1 Then
                jeuf.chiffre1.Text = chiffre2d
                jeuf.chiffre2.Text = chiffre1g
                jeuf.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the expected result is not negative.
                ' Example: chiffre2d = 3 and chiffre1g = 6 gives 6 − 3; equal values take the Else
                ' branch, which also works since the order no longer matters.
                If chiffre2d > chiffre1g Then
                    jeuf.chiffre1.Text = chiffre2d
                    jeuf.chiffre2.Text = chiffre1g
                Else
                    jeuf.chiffre1.Text = chiffre1g
                    jeuf.chiffre2.Text = chiffre2d
                End If

                jeuf.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the timer so the operand order differs between drops.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. This picks either operand order with equal chance.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    jeuf.chiffre1.Text = chiffre2d
                    jeuf.chiffre2.Text = chiffre1g
                Else
                    jeuf.chiffre1.Text = chiffre1g
                    jeuf.chiffre2.Text = chiffre2d
                End If

                jeuf.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division shows the larger value as the dividend, using the same ordering rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    jeuf.chiffre1.Text = chiffre2d
                    jeuf.chiffre2.Text = chiffre1g
                Else
                    jeuf.chiffre1.Text = chiffre1g
                    jeuf.chiffre2.Text = chiffre2d
                End If

                jeuf.signe1.Text = ":"

            End If

            ' The second row pairs the right neighbour's left number (chiffre3g) with this tile's
            ' right number (chiffre1d = 1). It uses the same four-way operation switch.
            If trd1 = 1 Then
                If operation = 1 Then
                    jeuf.chiffre3.Text = chiffre3g
                    jeuf.chiffre4.Text = chiffre1d
                    jeuf.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        jeuf.chiffre3.Text = chiffre3g
                        jeuf.chiffre4.Text = chiffre1d

                    Else
                        jeuf.chiffre3.Text = chiffre1d
                        jeuf.chiffre4.Text = chiffre3g

                    End If

                    jeuf.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        jeuf.chiffre3.Text = chiffre3g
                        jeuf.chiffre4.Text = chiffre1d
                    Else
                        jeuf.chiffre3.Text = chiffre1d
                        jeuf.chiffre4.Text = chiffre3g

                    End If

                    jeuf.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        jeuf.chiffre3.Text = chiffre3g
                        jeuf.chiffre4.Text = chiffre1d
                    Else
                        jeuf.chiffre3.Text = chiffre1d
                        jeuf.chiffre4.Text = chiffre3g
                    End If

                    jeuf.signe2.Text = ":"

                End If

            End If

            ' The third row pairs the lower tile's "h" number (chiffre4h) with this tile's bottom
            ' number (chiffre1b = 7).
            If trh1 = 1 Then
                If operation = 1 Then
                    jeuf.chiffre5.Text = chiffre4h
                    jeuf.chiffre6.Text = chiffre1b
                    jeuf.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        jeuf.chiffre5.Text = chiffre4h
                        jeuf.chiffre6.Text = chiffre1b
                    Else
                        jeuf.chiffre5.Text = chiffre1b
                        jeuf.chiffre6.Text = chiffre4h
                    End If
                    jeuf.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jeuf.chiffre5.Text = chiffre4h
                        jeuf.chiffre6.Text = chiffre1b
                    Else
                        jeuf.chiffre5.Text = chiffre1b
                        jeuf.chiffre6.Text = chiffre4h
                    End If
                    jeuf.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        jeuf.chiffre5.Text = chiffre4h
                        jeuf.chiffre6.Text = chiffre1b
                    Else
                        jeuf.chiffre5.Text = chiffre1b
                        jeuf.chiffre6.Text = chiffre4h
                    End If
                    jeuf.signe3.Text = ":"
                End If

            End If

            ' A row with no matching neighbour gets "/" in both operands and its result, and its
            ' result box is disabled so no answer can be entered for it.
            If trd1 = 0 Then
                jeuf.chiffre3.Text = "/"
                jeuf.chiffre4.Text = "/"
                jeuf.resultat2.Text = "/"
                jeuf.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                jeuf.chiffre5.Text = "/"
                jeuf.chiffre6.Text = "/"
                jeuf.resultat3.Text = "/"
                jeuf.resultat3.Enabled = False
            End If

            ' The total box is disabled only when the anchor row is the sole exercise. With at
            ' least one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                jeuf.total.Text = "/"
                jeuf.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two multiplier labels show
            ' nombrechiffre followed by " x". Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                jeuf.m1.Text = nombrechiffre & " x"
                jeuf.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    jeuf.m3.Text = nombrechiffre & " x"
                    jeuf.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jeuf.m5.Text = nombrechiffre & " x"
                    jeuf.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ' Mode 2 runs only when mode 1 placed nothing. It looks for an anchor to the right, so the
        ' drop target is the slot 30 px to its left.
        If trg1 = 0 Then
            'triangle de gauche .... déplacement à droite

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor filter as mode 1, but here the anchor's left edge ("g")
                            ' is read, since that is the edge facing the dropped tile.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 200, Top 100 gives a target of Left 170;
                                ' a drop at Left 163 gives 163 − 170 = −7, within ±10, so the tile
                                ' snaps to Left 170, Top 100.
                                If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And
                         triangle3_5.Left - (ctrl.Left - 30) <= 10 And triangle3_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colour 1 or 4 is required on the anchor's left edge,
                                    ' mirroring the 2-or-4 rule on right edges in mode 1.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle3_5.Top = ctrl.Top
                                        triangle3_5.Left = ctrl.Left - 30
                                        triangle3_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode. It is a shared field
                                        ' and is never reset in this handler, so a value of 1 can
                                        ' remain from an earlier drop.
                                        gauche = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            'triangle de droite .... utilisation ds triangle 2 ,3 et 4

            If trg2 = 1 Then

                ' Looks for a second placed tile directly to the left of the snapped tile, whose
                ' right edge ("d") touches this tile's left edge.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The left neighbour must sit exactly 30 px left on the same
                                    ' row.
                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then

                                        ' A right edge needs colour 2 or 4. The number is stored
                                        ' in chiffre3d for the second exercise row.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The tile was disabled by the snap, so it is
                                            ' re-enabled before returning to triangle3_2's
                                            ' position.
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Return
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next


                'triangle de dessous .... utilisation ds triangle 3 et 4 

                For f = 1 To 61

                    ' The bottom-neighbour search is identical to mode 1's: one row down at Top +
                    ' 53, "h" edge, colour 3 or 4.
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'triangle du dessous, reste t'il disponible?

            For h = 1 To 61

                ' This overlap check is the same as in mode 1. It also runs when mode 2 found no
                ' anchor, and then it compares against the tile's unmoved position.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The form for mode 2 is built the same way as for mode 1, with the roles of the edges
            ' swapped.
            If trg2 = 1 Then

                Dim jeuf As New calculseul


                jeuf.Show()

                'triangle de gauche 

                If operation = 1 Then
                    ' The first row pairs the anchor's left number (chiffre2g) with this tile's
                    ' right number (chiffre1d = 1). For example, chiffre2g = 4 with operation 1
                    ' shows 4 + 1.
                    jeuf.chiffre1.Text = chiffre2g
                    jeuf.chiffre2.Text = chiffre1d
                    jeuf.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        jeuf.chiffre1.Text = chiffre2g
                        jeuf.chiffre2.Text = chiffre1d
                    Else
                        jeuf.chiffre1.Text = chiffre1d
                        jeuf.chiffre2.Text = chiffre2g
                    End If

                    jeuf.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jeuf.chiffre1.Text = chiffre2g
                        jeuf.chiffre2.Text = chiffre1d
                    Else
                        jeuf.chiffre1.Text = chiffre1d
                        jeuf.chiffre2.Text = chiffre2g
                    End If

                    jeuf.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        jeuf.chiffre1.Text = chiffre2g
                        jeuf.chiffre2.Text = chiffre1d
                    Else
                        jeuf.chiffre1.Text = chiffre1d
                        jeuf.chiffre2.Text = chiffre2g
                    End If

                    jeuf.signe1.Text = ":"

                End If

                'triangle du milieu # droite

                If trd2 = 1 Then
                    ' The second row pairs the left neighbour's right number (chiffre3d) with this
                    ' tile's left number (chiffre1g = 6).
                    If operation = 1 Then
                        jeuf.chiffre3.Text = chiffre3d
                        jeuf.chiffre4.Text = chiffre1g
                        jeuf.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g

                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d

                        End If

                        jeuf.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g
                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d

                        End If

                        jeuf.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g
                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d
                        End If

                        jeuf.signe2.Text = ":"

                    End If

                End If


                'triangle du dessous , utilisation de hchiffre

                If trh2 = 1 Then
                    ' The third row is again the lower tile's number against this tile's bottom
                    ' number 7.
                    If operation = 1 Then
                        jeuf.chiffre5.Text = chiffre4h
                        jeuf.chiffre6.Text = chiffre1b
                        jeuf.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = ":"
                    End If

                End If

                'gestion de l'apparition du signe division

                If trd2 = 0 Then
                    ' Rows without a neighbour are shown as "/" and locked, as in mode 1.
                    jeuf.chiffre3.Text = "/"
                    jeuf.chiffre4.Text = "/"
                    jeuf.resultat2.Text = "/"
                    jeuf.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    jeuf.chiffre5.Text = "/"
                    jeuf.chiffre6.Text = "/"
                    jeuf.resultat3.Text = "/"
                    jeuf.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    jeuf.total.Text = "/"
                    jeuf.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as mode 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    jeuf.m1.Text = nombrechiffre & " x"
                    jeuf.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        jeuf.m3.Text = nombrechiffre & " x"
                        jeuf.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jeuf.m5.Text = nombrechiffre & " x"
                        jeuf.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Mode 3 runs only when neither side anchor was found. It looks for an anchor directly
        ' below, so the tile must be dropped about one row (53 px) above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's top-edge key ("h") is read, since that is the edge
                                ' facing the dropped tile above it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Top − anchorTop + 53 is the distance from the slot one row up.
                                ' Example: anchor at Top 300, Left 120; a drop at Top 250, Left
                                ' 125 gives 250 − 300 + 53 = 3 and 125 − 120 = 5, so the tile
                                ' snaps to Top 247, Left 120.
                                If triangle3_5.Top - ctrl.Top + 53 <= 10 And triangle3_5.Top - ctrl.Top + 53 >= -10 And triangle3_5.Left - ctrl.Left <= 10 _
                             And triangle3_5.Left - ctrl.Left >= -10 Then

                                    ' Colour 3 or 4 on the anchor's top edge is required, the same
                                    ' rule used for bottom neighbours in the other modes.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' The snap puts the tile exactly 53 px above the anchor,
                                        ' which keeps the later exact-equality neighbour tests
                                        ' consistent.
                                        triangle3_5.Top = ctrl.Top - 53
                                        triangle3_5.Left = ctrl.Left
                                        triangle3_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            'triangle de droite .... utilisation ds triangle 2 ,3 et 4

            If trg3 = 1 Then


                ' Looks for a placed tile directly to the left, whose right edge must carry colour
                ' 2 or 4. A match stores chiffre3d and sets trd3.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The left neighbour must sit exactly 30 px left on the same
                                    ' row.
                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Return

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next


                'triangle de gauche .... utilisation ds triangle 2 ,3 et 4

                For f = 1 To 61

                    ' The right-neighbour search also sets trd3 when it matches, so either side
                    ' neighbour turns on the second row. The form reads chiffre3d for that row.
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle3_5.Left + 30 = ctrl3.Left And triangle3_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'triangle du dessous, reste t'il disponible?

            For h = 1 To 61

                ' This overlap check is the same as in the other modes. A collision undoes the
                ' snap and returns before any form is shown.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Return
                                End If

                            End If
                        End If
                    Next

                Next

            Next


            ' The form for mode 3: the anchor sits under this tile, so the first row pairs the
            ' anchor's "h" number with this tile's bottom number.
            If trg3 = 1 Then


                ' triangle du dessous

                Dim jeuf As New calculseul


                jeuf.Show()

                If operation = 1 Then
                    ' chiffre2h (the anchor's number) is shown against chiffre1b = 7. For example,
                    ' chiffre2h = 9 with operation 2 shows 9 − 7, since 9 > 7.
                    jeuf.chiffre1.Text = chiffre2h
                    jeuf.chiffre2.Text = chiffre1b
                    jeuf.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        jeuf.chiffre1.Text = chiffre2h
                        jeuf.chiffre2.Text = chiffre1b
                    Else
                        jeuf.chiffre1.Text = chiffre1b
                        jeuf.chiffre2.Text = chiffre2h
                    End If

                    jeuf.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        jeuf.chiffre1.Text = chiffre2h
                        jeuf.chiffre2.Text = chiffre1b
                    Else
                        jeuf.chiffre1.Text = chiffre1b
                        jeuf.chiffre2.Text = chiffre2h
                    End If

                    jeuf.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        jeuf.chiffre1.Text = chiffre2h
                        jeuf.chiffre2.Text = chiffre1b
                    Else
                        jeuf.chiffre1.Text = chiffre1b
                        jeuf.chiffre2.Text = chiffre2h
                    End If

                    jeuf.signe1.Text = ":"

                End If

                'triangle du milieu à droite

                If trd3 = 1 Then
                    ' The second row pairs chiffre3d with this tile's left number 6 and is shown
                    ' only when trd3 is 1.
                    If operation = 1 Then
                        jeuf.chiffre3.Text = chiffre3d
                        jeuf.chiffre4.Text = chiffre1g
                        jeuf.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g

                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d

                        End If

                        jeuf.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g
                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d

                        End If

                        jeuf.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jeuf.chiffre3.Text = chiffre3d
                            jeuf.chiffre4.Text = chiffre1g
                        Else
                            jeuf.chiffre3.Text = chiffre1g
                            jeuf.chiffre4.Text = chiffre3d
                        End If

                        jeuf.signe2.Text = ":"

                    End If

                End If

                'triangle du dessous , utilisation de hchiffre

                If trh3 = 1 Then
                    ' The third row is shown only when trh3 is 1. trh3 is zeroed at the start of
                    ' the handler and is not set anywhere in mode 3's searches above.
                    If operation = 1 Then
                        jeuf.chiffre5.Text = chiffre4h
                        jeuf.chiffre6.Text = chiffre1b
                        jeuf.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            jeuf.chiffre5.Text = chiffre4h
                            jeuf.chiffre6.Text = chiffre1b
                        Else
                            jeuf.chiffre5.Text = chiffre1b
                            jeuf.chiffre6.Text = chiffre4h
                        End If
                        jeuf.signe3.Text = ":"
                    End If

                End If

                'gestion de l'apparition du signe division

                If trd3 = 0 Then
                    ' Rows with no matching neighbour are shown as "/" and locked, as in the other
                    ' modes.
                    jeuf.chiffre3.Text = "/"
                    jeuf.chiffre4.Text = "/"
                    jeuf.resultat2.Text = "/"
                    jeuf.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    jeuf.chiffre5.Text = "/"
                    jeuf.chiffre6.Text = "/"
                    jeuf.resultat3.Text = "/"
                    jeuf.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    jeuf.total.Text = "/"
                    jeuf.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    jeuf.m1.Text = nombrechiffre & " x"
                    jeuf.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        jeuf.m3.Text = nombrechiffre & " x"
                        jeuf.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jeuf.m5.Text = nombrechiffre & " x"
                        jeuf.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' No mode found an anchor, so the tile is moved back onto triangle3_2's position wherever
        ' it was dropped. Its Enabled state is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_5.Top = triangle3_2.Top
            triangle3_5.Left = triangle3_2.Left
        End If


        ' This is reached only when a placement survived every colour and overlap check, since
        ' each rejection returns earlier. compteurtriangle therefore counts successful drops, and
        ' its number is written into compteur's text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
