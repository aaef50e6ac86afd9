' Handles the release of the draggable triangle tile triangle18_6 on Panel1: a right click swaps
' it for triangle18_1, and a left-button drop tries to snap it beside a placed (disabled)
' triangle. The drop is tried in up to three layouts in turn: the tile to the right of an anchor,
' to its left, then below it. Each layout first snaps to an anchor within a 10-pixel tolerance. It
' then checks two further sides by exact offsets of 30 and 53 pixels and rejects a spot already
' held by an even-suffixed placed triangle. A colour mismatch or an occupied spot sends the tile
' back to triangle18_1's position and ends the handler. On success a calculseul form is filled
' with one sum per touching side, following the operation mode, and the placement counter rises.
Imports AxTRANSPICTURE
Imports System.Drawing.Drawing2D
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    'désignation des actions de mouvement et newtriangle
    Private Sub triangle18_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_6.MouseUpEvent
        ' Only buttons 1 and 2 are tested; any other button value skips both branches and still
        ' runs the whole drop logic below.
        If e.button = 2 Then
            ' Button 2 is the right button. It swaps this tile for triangle18_1, and the drop logic
            ' below does not run afterwards.
            triangle18_6.Visible = False
            triangle18_1.Visible = True
            triangle18_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button; the placement checks that follow run
        ' either way.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this method, so they keep their values between
        ' drops; resetting them here stops a previous drop's matches from choosing a layout or
        ' filling a form. trgN marks the anchor match of layout N, and trdN and trhN mark its two
        ' extra sides.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's three sides, each used as the second operand of a sum:
        ' chiffre1g is paired with a neighbour's d value, chiffre1d with a neighbour's g value,
        ' and chiffre1h with a neighbour's b value.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 9

        'déclaration compteur boucle
        'début creation triangle
        For a = 1 To 61
            ' Layout 1 puts the tile to the right of an anchor. Only the odd suffixes 1, 3 and 5
            ' are built, so names like triangle12_3 are searched here, while even-suffixed
            ' triangles are left to the overlap check further down. The scan does not stop on a
            ' match: later names are compared against the already snapped position.
            For b = 1 To 5 Step 2
                'chiffre1 compteur
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                    If ctrl.Name = triangle Then
                        'verif si le socle est compléter par le pointage d'un triangle
                        If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 runs to the end of the string, so triangle18_3 gives
                            ' coul18_3d; the final letter picks the side (d, g or b) whose colour
                            ' is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before the call and couleur is tested after it, so
                            ' couleur_triangle works through these shared fields rather than
                            ' through arguments.
                            couleur_triangle()
                            ' Tolerance box of 10 pixels around the slot 30 pixels right of the
                            ' anchor. Example: an anchor at Left 100, Top 200 and a tile at Left
                            ' 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both in range,
                            ' so the tile snaps to Left 130, Top 200.
                            If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left + 30) <= 10 And triangle18_6.Left - (ctrl.Left + 30) >= -10 Then
                                'calcul si le triangle poikl est le petit chiffre
                                If couleur = 2 Or couleur = 4 Then
                                    ' Colour 2 or 4 accepts the anchor's right side. The number is
                                    ' fetched the same way as the colour: chiffre is set,
                                    ' chiffrage is called, then chiffred is copied into chiffre2d
                                    ' for the first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'calcul du résultat
                                    triangle18_6.Top = ctrl.Top
                                    triangle18_6.Left = ctrl.Left + 30
                                    ' Snapping makes the later offsets exact, which the side
                                    ' checks need because they compare with = rather than a
                                    ' tolerance. Disabling the tile marks it placed for
                                    ' Enabled-based searches like the ones in this handler.
                                    triangle18_6.Enabled = False

                                    'à placer au niveau du pointage
                                    trg1 = 1

                                Else
                                    ' A wrong colour on a matching anchor sends the tile back to
                                    ' triangle18_1's position and ends the handler, so no form is
                                    ' opened and the counter is not updated; Enabled is left as it
                                    ' was.
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour check, run only after an anchor snap. It requires the neighbour to
        ' sit exactly 30 pixels right of the snapped tile on the same row, so only triangles
        ' already at grid positions match.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Only disabled, that is placed, triangles are considered as
                            ' neighbours.
                            If ctrl2.Enabled = False Then

                                ' Suffix g looks up the neighbour's left-side colour, the side
                                ' facing this tile's right edge; colour 1 or 4 is accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle18_6.Left + 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                    'calcul si le triangle poikl est le petit chiffre
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        'calcul du résultat
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, Enabled is restored here
                                        ' because the snap already disabled the tile. Values read
                                        ' so far stay in their fields, but no form is opened and
                                        ' the counter is not updated.
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Vertical neighbour check for layout 1, using suffix b and accepting colours 3 or 4.
        If trg1 = 1 Then
            'chiffre3 compteur
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                ' The neighbour must sit exactly 53 pixels above the snapped tile
                                ' in the same column; 53 is the vertical step used by all three
                                ' layouts.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                'verif si le socle est compléter par le pointage d'un triangle
                                If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then

                                    'calcul si le triangle poikl est le petit chiffre
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        'calcul du résultat
                                        trh1 = 1

                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next
        End If
        ' Overlap check, run even when no anchor matched. Even-suffixed names are scanned, and a
        ' disabled one at exactly the tile's position blocks the drop. The name test excludes
        ' triangle18_6 itself, which is also even-suffixed and is disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then


                                'replacer le triangle
                                'restauration des valeures
                                triangle18_6.Enabled = True
                                ' The rejection path resets the position and re-enables the tile,
                                ' so it no longer counts as placed for Enabled-based searches.
                                triangle18_6.Top = triangle18_1.Top
                                triangle18_6.Left = triangle18_1.Left
                                triangle18_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' A new calculseul form is created and shown for layout 1, then filled. It has three rows,
        ' one per side; rows for unmatched sides are blanked further down.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()


            ' operation selects the sign: 1 shows +, 2 shows -, 3 shows x and 4 shows :. Any other
            ' value leaves the first row's operands and sign unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. A right side of 5 against
                ' chiffre1g = 3 shows 5 - 3, and a right side of 2 shows 3 - 2. Equal values take
                ' the Else branch, which produces the same text.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. 2 * Rnd lies in [0, 2), so Int of it plus 1 is
                ' 1 or 2, which picks the operand order. Example: Rnd = 0.7 gives Int(2.4) = 2,
                ' putting chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands like subtraction, larger first, and shows ':' as
                ' the sign.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If


            ' The second row is filled only when the right-hand neighbour matched. It pairs the
            ' neighbour's number chiffre3g with this tile's chiffre1d under the same operation
            ' rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so two multiplication rows on one form
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"

                End If

            End If


            ' The third row pairs the vertical neighbour's chiffre4b with chiffre1h and is filled
            ' only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"

                End If

            End If


            ' Unmatched sides show / in both operands and the result, and their result field is
            ' disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If
            ' When only the anchor matched, the total field is also shown as / and disabled,
            ' leaving the first row as the only live sum.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix label.
            ' m3 to m6 are set only for rows that hold real numbers.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Layout 2 is tried only if layout 1 found no anchor. The tile sits to the left of the
        ' anchor, so the slot is 30 pixels left and the anchor's g side is matched, accepting
        ' colours 1 or 4.
        If trg1 = 0 Then
            'chiffre2 compteur gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    'chiffre1 compteur
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                        If ctrl.Name = triangle Then
                            'verif si le socle est compléter par le pointage d'un triangle
                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel box as layout 1, centred on
                                ' ctrl.Left - 30. Example: an anchor at Left 100 and a tile at
                                ' Left 65 give 65 - 70 = -5, which is in range, so the tile snaps
                                ' to Left 70.
                                If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left - 30) <= 10 And triangle18_6.Left - (ctrl.Left - 30) >= -10 Then
                                    'calcul si le triangle poikl est le petit chiffre
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'calcul du résultat
                                        triangle18_6.Top = ctrl.Top
                                        triangle18_6.Left = ctrl.Left - 30
                                        triangle18_6.Enabled = False

                                        'à placer au niveau du pointage
                                        trg2 = 1
                                        ' gauche is set to 1 only in this layout, alongside trg2.
                                        gauche = 1
                                    Else
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In layout 2 the side neighbour is on the far left, exactly 30 pixels left of the
            ' snapped tile. Its d side is matched with colours 2 or 4, and the value is stored in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        'calcul si le triangle poikl est le petit chiffre
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'calcul du résultat
                                            trd2 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The vertical neighbour is checked as in layout 1, 53 pixels above, and writes the
            ' same chiffre4b field.
            If trg2 = 1 Then
                'chiffre3 compteur
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    'verif si le socle est compléter par le pointage d'un triangle
                                    If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then

                                        'calcul si le triangle poikl est le petit chiffre
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            'calcul du résultat
                                            trh2 = 1
                                        Else
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If
            ' Same overlap rejection as after layout 1. If layout 2 found no anchor, the tile has
            ' not moved, so this repeats the earlier check on the same position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then


                                    'replacer le triangle
                                    'restauration des valeures
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Layout 2's form pairs chiffre2g with chiffre1d in the first row, chiffre3d with
            ' chiffre1g in the second and chiffre4b with chiffre1h in the third, under the same
            ' operation rules as layout 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"

                    End If

                End If
                ' Blanking of unmatched rows and of the total follows layout 1, keyed on trd2 and
                ' trh2.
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
                ' Prefix labels follow the same row rule as layout 1.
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
        ' Layout 3 is tried only when neither side layout found an anchor. The tile goes 53 pixels
        ' below the anchor in the same column, and the anchor's b side is matched with colours 3
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            'chiffre2 compteur gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    'chiffre1 compteur
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                        If ctrl.Name = triangle Then
                            'verif si le socle est compléter par le pointage d'un triangle
                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 centres the box on ctrl.Top + 53. Example: an
                                ' anchor at Top 200 and a tile at Top 258 give 258 - 200 - 53 = 5,
                                ' which is in range; with Left also within 10, the tile snaps to
                                ' Top 253 and the anchor's Left.
                                If triangle18_6.Top - ctrl.Top - 53 <= 10 And triangle18_6.Top - ctrl.Top - 53 >= -10 And triangle18_6.Left - ctrl.Left <= 10 And triangle18_6.Left - ctrl.Left >= -10 Then
                                    'calcul si le triangle poikl est le petit chiffre
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        'calcul du résultat
                                        triangle18_6.Top = ctrl.Top + 53
                                        triangle18_6.Left = ctrl.Left
                                        triangle18_6.Enabled = False

                                        'à placer au niveau du pointage
                                        trg3 = 1

                                    Else
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Layout 3's first side neighbour is 30 pixels left. It is read from its d side into
            ' chiffre3d and flagged by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then
                                        'calcul si le triangle poikl est le petit chiffre
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'calcul du résultat
                                            trd3 = 1
                                        Else
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                'chiffre3 compteur
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    ' Here trh3 flags the right-hand neighbour, 30 pixels right
                                    ' and read from its g side into chiffre4g. In the other
                                    ' layouts trh marks a vertical neighbour.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'verif si le socle est compléter par le pointage d'un triangle
                                    If triangle18_6.Left + 30 = ctrl3.Left And triangle18_6.Top = ctrl3.Top Then

                                        'calcul si le triangle poikl est le petit chiffre
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            'calcul du résultat
                                            trh3 = 1

                                        Else
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next
            End If
            ' Overlap rejection again, now against the layout 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls ' parcoure la panel à la recherche du nom du triangle à zero
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then


                                    'replacer le triangle
                                    'restauration des valeures
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Layout 3's form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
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
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"

                    End If

                End If
                ' Rows 2 and 3 are blanked from trd3 and trh3 in the same way as in the other
                ' layouts.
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
        ' No layout found an anchor, so the tile returns to triangle18_1's position; Enabled is
        ' not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_6.Top = triangle18_1.Top
            triangle18_6.Left = triangle18_1.Left
        End If
        ' The counter rises by one per successful placement, whichever layout produced it.
        ' Rejection paths exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
    'fin du programme chiffre1

End Class
