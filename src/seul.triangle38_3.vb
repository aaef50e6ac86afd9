' Handles the release of the draggable tile triangle38_3 on Panel1. A right click swaps it for
' triangle38_4; any other button tests the drop against tiles already fixed on the board. Three
' placements are tried in order: 30 px right of a fixed tile, then 30 px left of one, then 53 px
' above one. The first that fits snaps the tile and disables it, and its remaining edges are then
' checked against exact neighbours. Colour codes and edge digits come from couleur_triangle and
' chiffrage through the shared fields couleur1/couleur and chiffre, so each call needs its input
' field set just before it. When the tile stays placed, a calculseul window opens with one
' arithmetic row per matched edge and the counter goes up; a wrong colour, an overlap or no fit
' sends the tile back to triangle38_2's position.
Imports System.Math

Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each path out of this handler either leaves triangle38_3 disabled at a snapped position or
    ''' moves it back onto triangle38_2's spot. The nine trg/trd/trh flags only record what matched
    ''' during this one release.
    ''' </summary>
    Private Sub triangle38_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_3.MouseUpEvent

        ' The right button hides this tile and brings triangle38_4 to the front in its place. The
        ' placement checks below do not run for triangle38_3 on the same release.
        If e.button = 2 Then
            triangle38_3.Visible = False
            triangle38_4.Visible = True
            ' BringToFront puts triangle38_4 above the other controls in Panel1, so it is drawn
            ' over any tile at the same place.
            triangle38_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only button 1 clears the shared _mouseDown field. A button other than 1 or 2 leaves
            ' it unchanged but still runs all the placement checks below.
            _mouseDown = False
        End If

        ' The flags are form-level, so they are zeroed on every release; otherwise results from an
        ' earlier drop could leak into this one. Suffix 1, 2 and 3 belong to the right-of, left-of
        ' and above placements. trg marks the first contact, trd a side neighbour and trh the
        ' neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'valeur du chiffre triangle 
        chiffre1g = 8 'grille centrale
        chiffre1d = 9 'grille droite
        chiffre1b = 4 'grille bas

        ' Placement 1 scans the names triangle1_2 to triangle61_6 with even suffixes only, looking
        ' for a fixed tile that triangle38_3 now sits to the right of. Because of the even
        ' suffixes, triangle38_3 itself never appears in this scan. A name with no control on the
        ' panel simply matches nothing. chiffre1g, chiffre1d and chiffre1b are this tile's own
        ' fixed digits, paired later with the neighbours' digits.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 183 names rescans every control in Panel1, so the cost of a pass
                ' grows with the number of controls on the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the mark of a tile already fixed on the board. The
                        ' Top limit keeps only tiles whose top is at least one tile height above
                        ' socle1, so lower tiles are never used as the first anchor. The later
                        ' exact-neighbour passes have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", and the
                            ' length 12 just takes the rest of the name. For example, triangle12_4
                            ' gives couleur1 = coul12_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, which runs with couleur1 just
                            ' set, so the two steps must stay in this order in every pass.
                            couleur_triangle()
                            ' This is a snap window of ±10 px on both axes around the point 30 px
                            ' right of the fixed tile. With a tile at Left 200, Top 100, a drop at
                            ' Left 236, Top 95 gives differences 6 and -5, so it matches and is
                            ' moved to exactly 230, 100.
                            If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left + 30) <= 10 And triangle38_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 or 4 accept this edge. Code 4 is accepted in every
                                ' colour test of this handler, whatever the side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same coulN_M name and its result is taken
                                    ' from chiffred, the field that goes with the d suffix. The g
                                    ' and h passes read chiffreg and chiffreh the same way.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_3.Top = ctrl.Top
                                    triangle38_3.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same mark the scans use to
                                    ' recognise fixed tiles.
                                    triangle38_3.Enabled = False
                                    ' The loops keep running after a hit. A later name that also
                                    ' matches would snap the tile again and overwrite chiffre2d.
                                    trg1 = 1


                                Else
                                    ' A wrong colour puts the tile back on triangle38_2's position
                                    ' and ends the handler. No window opens and the counter is not
                                    ' touched.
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

        ' This is the second edge for placement 1, now that the position is exact. A fixed tile
        ' must sit exactly 30 px further right at the same Top, with no tolerance, and its g
        ' colour must be 1 or 4. A match gives chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix selects the colour of the neighbour's side that
                                ' faces this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle38_3.Left + 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap. The tile returns to
                                        ' triangle38_2's spot and is enabled again, because it was
                                        ' disabled when it snapped at the first edge.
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

        ' Bottom edge: a fixed tile exactly 53 px lower at the same Left must show code 3 or 4 on
        ' its h side. 53 is the vertical step used throughout, as 30 is the horizontal one.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then
                                    ' A wrong bottom colour undoes the placement even when the
                                    ' side edge matched, so every touching edge must agree for the
                                    ' tile to stay.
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

        ' This overlap guard runs whatever happened above. It scans odd-suffix tiles (_1, _3, _5)
        ' that are fixed at exactly the same Top and Left as triangle38_3; such a tile means the
        ' spot is taken, so this tile is reset and enabled. The name test excludes triangle38_3,
        ' which carries an odd suffix and is disabled once snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' c4 needs both coordinates equal, with no tolerance, so a tile one
                            ' pixel off does not count as overlapping.
                            Dim c4 As Boolean = triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3"
                            If c4 <> True Then
                                'rien
                            Else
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

        'affichage calcul du 3 triangles
        If trg1 = 1 Then
            ' A new calculseul window is opened for each successful drop. Row 1 pairs the anchor's
            ' digit chiffre2d with chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3
            ' pairs chiffre4h with chiffre1b.
            Dim calc As New calculseul
            calc.Show()
            ' Timer2 is started and valide is set to 1 whenever a calculation window opens, the
            ' same in all three placements.
            Timer2.Enabled = True
            valide.Text = 1

            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value writes nothing into row 1.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the row never asks for a negative
                ' result. For example, chiffre2d 3 and chiffre1g 8 show 8 - 3. Equal values take
                ' the Else branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. 1 keeps the neighbour's digit first and 2 swaps the
                ' factors; the product is the same either way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched, using the same four
            ' operation rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so the rows of one window can differ in
                    ' which factor comes first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only when the tile below matched; it pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If

                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"

                End If

            End If

            ' A row without a matching neighbour shows / in each of its cells and its result box
            ' is disabled, leaving only matched edges to answer.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False

            End If

            ' When only row 1 is filled, the total box is also shown as / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets the nombrechiffre
            ' prefix; for example, nombrechiffre 3 shows "3 x". Rows shown as / get no prefix.
            If chiffremultiple = 1 Then

                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        'affichage calcul du 3 triangles inverse
        If trg1 = 0 Then
            ' Placement 2 is tried only when placement 1 found nothing. The tile must sit about 30
            ' px left of a fixed tile (Left near ctrl.Left - 30, same ±10 px window) whose g
            ' colour is 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 And triangle38_3.Left - (ctrl.Left - 30) <= 10 And triangle38_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_3.Top = ctrl.Top
                                        triangle38_3.Left = ctrl.Left - 30
                                        triangle38_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement and is never
                                        ' reset in this handler, so it stays 1 after later drops.
                                        gauche = 1


                                    Else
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

            ' This is the second edge for placement 2. A fixed tile exactly 30 px further left at
            ' the same Top must have d colour 2 or 4, and it supplies chiffre3d.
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


            ' The bottom-edge test is the same as in placement 1, but it records into trh2.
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

            ' This overlap guard runs again after placement 2, now against the position the tile
            ' may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim c4 As Boolean = triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3"
                                If c4 = True Then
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

            If trg2 = 1 Then
                ' This window mirrors placement 1. Row 1 pairs chiffre2g with chiffre1d and row 2
                ' pairs chiffre3d with chiffre1g, while row 3 is unchanged.
                Dim calc2 As New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If

                ' Row 2 appears only when the left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 appears only when the tile below matched during placement 2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If

                ' These are the same / placeholders and disabled result boxes as in the first
                ' window, keyed on the trd2/trh2 flags.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' The prefixes follow the same rule as in the first window.
                If chiffremultiple = 1 Then

                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Placement 3 is tried only when neither side fit, and the tile must sit about 53 px above
        ' a fixed tile. The test keeps Top within 10 of ctrl.Top - 53; for example, an anchor at
        ' Top 300 and a drop at Top 240 gives -7 and snaps to 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle38_3.Top - ctrl.Top + 53 <= 10 And triangle38_3.Top - ctrl.Top + 53 >= -10 And triangle38_3.Left - ctrl.Left <= 10 And triangle38_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must show code 3 or 4, and its digit
                                    ' becomes chiffre2h.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle38_3.Top = ctrl.Top - 53
                                        triangle38_3.Left = ctrl.Left
                                        triangle38_3.Enabled = False
                                        trg3 = 1

                                    Else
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

            ' The left neighbour must sit exactly 30 px further left at the same Top, with d
            ' colour 2 or 4, and it gives chiffre3d.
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

            ' The right neighbour must sit exactly 30 px further right with g colour 1 or 4. A
            ' match also sets trd3, the same flag as the left-hand check.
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
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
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

            ' This overlap guard runs a third time, against the snapped position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim c4 As Boolean = triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3"
                                If c4 <> True Then
                                    'rien
                                Else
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

            If trg3 = 1 Then
                ' Row 1 pairs the lower tile's chiffre2h with this tile's chiffre1b, and row 2
                ' pairs chiffre3d with chiffre1g.
                Dim calc3 As New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"

                End If

                ' Row 2 of this window depends on trd3, which either side check can set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If

                End If

                ' Rows without a match get the same / placeholders as the other two windows.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' The prefixes follow the same rule as the other windows, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because each later placement runs only when
        ' the earlier ones stayed 0. Paths that exit early skip this, so the counter grows by one
        ' per drop that stays placed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No placement fit, so the tile returns to triangle38_2's position; its Enabled state is
        ' not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle38_3.Top = triangle38_2.Top
            triangle38_3.Left = triangle38_2.Left

        End If


    End Sub
End Class
