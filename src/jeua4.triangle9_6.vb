' Handles the release of the draggable triangle9_6 tile on Panel1. It tries to snap the tile next
' to a placed tile, checks that the couleur codes of the sides that touch agree, and opens a
' calculseul form with one arithmetic row for each side that matched. Three attempts run in a
' fixed order: to the right of a placed tile, to its left, then below it. Each later attempt runs
' only while the earlier attempts' trg flags are still 0. Placed tiles are found as disabled
' controls named triangle<a>_<b>. Data passes to couleur_triangle and chiffrage only through
' shared fields: couleur1 and chiffre go in, couleur and chiffreg/chiffred/chiffreb are read back.
' A couleur mismatch or an overlap sends the tile back to triangle9_1's position and ends the
' handler before any form opens or the counter changes.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler returns nothing and works only through form fields. It sets the trg/trd/trh
    ''' flags, the chiffre2x/3x/4x numbers, couleur1, chiffre, mul and gauche. It also increments
    ''' compteurtriangle. Every call to couleur_triangle or chiffrage must come right after its
    ''' input field is set and must be followed at once by a read of its output field.
    ''' </summary>
    Private Sub triangle9_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_6.MouseUpEvent
        ' A right click swaps this tile for triangle9_1, and the handler stops there, so the whole
        ' placement search below does not run for triangle9_6.
        If e.button = 2 Then
            triangle9_6.Visible = False
            triangle9_1.Visible = True
            triangle9_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release ends the drag here. Any other button that is not the right
        ' one still falls through to the placement search and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release. The trg, trd and trh flags with suffix 1, 2
        ' or 3 belong to the right, left and below attempts. In each attempt they record whether
        ' the anchor side, the second neighbour and the third neighbour matched. Later attempts
        ' and the calculation rows decide what to do from these flags alone.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' chiffre1g, chiffre1d and chiffre1h are this tile's own numbers for its g, d and h sides.
        ' Each calculation row below pairs one of them with the facing side of a placed neighbour.
        ' For example, chiffre1g is paired with chiffre2d when the tile sits to the right of a
        ' placed tile.
        chiffre1g = 4 'on remet les chiffres en entrée des triangle 9 je ne sait pourquoy mais en passant par les triangle 9 les chiffres sont modifier ce doit servir a cela....
        chiffre1d = 5
        chiffre1h = 9
        '---------------------------------------------------------------------------------------------------
        '                 début du placement triangle
        '---------------------------------------------------------------------------------------------------
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each of the 61 × 3 = 183 names, the whole of Panel1.Controls is scanned. A
                ' name with no matching control just produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, because this handler
                        ' disables triangle9_6 once it snaps. The Top test skips every anchor when
                        ' the tile was released within one triangle1_1 height of socle1's top, or
                        ' lower.
                        If Not ctrl.Enabled And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(name, 9, 12) drops the 8-character "triangle" prefix. For
                            ' triangle12_3, couleur1 becomes "coul12_3d". The final letter names
                            ' the side whose code couleur_triangle leaves in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed anchor, whether it is near or
                            ' not. couleur is read only when the proximity test below passes.
                            couleur_triangle()
                            ' The window is ±10 px on each axis around the point (ctrl.Top,
                            ' ctrl.Left + 30). Example: an anchor at Top 100, Left 200 accepts the
                            ' tile at Top 92 and Left 238, because 92 − 100 = −8 and 238 − 230 =
                            ' 8.
                            If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 _
                            And triangle9_6.Left - (ctrl.Left + 30) <= 10 And triangle9_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The drop is accepted only when the anchor's d side has couleur 2
                                ' or 4. Any other value cancels the whole release through the Else
                                ' branch.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the name in chiffre, and chiffred is read
                                    ' straight after the call. Copying it into chiffre2d keeps the
                                    ' value safe from later chiffrage calls.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what allows the neighbour
                                    ' and overlap checks below to use strict equality instead of
                                    ' the ±10 px window.
                                    triangle9_6.Top = ctrl.Top
                                    triangle9_6.Left = ctrl.Left + 30
                                    triangle9_6.Enabled = False
                                    ' The scan does not stop at the first match. A later anchor
                                    ' that also falls inside the window snaps the tile again and
                                    ' overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a mismatch the tile jumps back to triangle9_1's position.
                                    ' No later attempt, form or counter update runs.
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' Second neighbour for the right attempt: a placed tile exactly 30 px further right at the
        ' same Top. Its g side must have couleur 1 or 4, and its number goes into chiffre3g to be
        ' paired with chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Strict equality works only because of the snap. With triangle9_6
                                ' at Left 230 and Top 100, only a tile at Left 260 and Top 100
                                ' qualifies.
                                If triangle9_6.Left + 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed tile whose Top equals triangle9_6.Top − 53, meaning 53 px
        ' above, at the same Left. Its b side must have couleur 3 or 4, and its number pairs with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the left attempt's upper
                                        ' neighbour. Only one attempt fills it on any given
                                        ' release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '----------------------------------------------------------------------------------------------
        '                 fin placement triangle finishé
        '---------------------------------------------------------------------------------------------
        '                 début du zéro
        '---------------------------------------------------------------------------------------------
        For h = 1 To 61 'ajouté le zéro 3eme partie
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test leaves out triangle9_6 itself. After a snap it is
                            ' disabled and sits at its own position, so without the test it would
                            ' always match.
                            If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                triangle9_6.Enabled = True
                                triangle9_6.Top = triangle9_1.Top
                                triangle9_6.Left = triangle9_1.Left
                                triangle9_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '---------------------------------------------------------------------------------------
        '              fin du zéro
        '------------------------------------------------------------------------------------------------
        '              début du calcul
        '------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            Dim calcul2 As New calculseul
            calcul2.Show()
            ' operation picks the row's sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. With
            ' + the anchor number always comes first. With - and : the larger number comes first,
            ' so chiffre2d = 3 and chiffre1g = 4 gives 4 - 3. Any other operation value leaves the
            ' row untouched.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. Randomize before each draw reseeds from the system timer.
                ' The result only swaps the order of the two factors.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the upper neighbour matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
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
            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is then disabled, so nothing can be typed into it.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' The total box is closed only when row 1 stands alone. With at least one extra row it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both factor labels of each filled row get nombrechiffre &
            ' " x" as a prefix, so nombrechiffre = 3 shows "3 x". Rows 2 and 3 get the prefix only
            ' when their neighbour matched.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------
        '              début du triangle gauche
        '-----------------------------------------------------------------------------------------
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-and-above-socle filter as the first attempt, applied
                            ' to the same odd-indexed anchors.
                            If Not ctrl.Enabled And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (ctrl.Top, ctrl.Left − 30) with the same ±10 px
                                ' window. For an anchor at Left 200, the tile's Left may be
                                ' anywhere from 160 to 180.
                                If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 _
                                    And triangle9_6.Left - (ctrl.Left - 30) <= 10 And triangle9_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_6.Top = ctrl.Top
                                        triangle9_6.Left = ctrl.Left - 30
                                        triangle9_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by a left snap, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        ' This mismatch comes before any snap in this attempt, so
                                        ' Enabled is left alone.
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Far-side neighbour for the left attempt: a placed tile exactly 30 px to the left at
            ' the same Top. Its d side must have couleur 2 or 4, and its number goes into
            ' chiffre3d to be paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour, with the same rule as in the right attempt: 53 px above at the same
            ' Left, b side couleur 3 or 4, number into chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated inside this branch, so a taken spot found after a left
            ' snap also cancels before calcul3 opens.
            For h = 1 To 61 'ajout zero
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul3 is built like calcul2 but from the left-attempt numbers: row 1 is chiffre2g
            ' with chiffre1d, row 2 is chiffre3d with chiffre1g, and row 3 is chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2 or 4: chiffre2g = 8 and chiffre1d = 5 puts 8 first.
                    ' If chiffre2g were 2, the row would read 5 then 2.
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 exists only when the left-hand neighbour matched.
                If trd2 = 1 Then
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
                ' Row 3 exists only when the upper neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked with "/" and locked, the same as in calcul2.
                If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as in calcul2, but is keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '_--------------------------------------------------------------------------------------
        '              fin des triangle gauche
        '-----------------------------------------------------------------------------------
        '              début du triangle bas
        '-----------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is (ctrl.Top + 53, ctrl.Left). An anchor at Top 100
                                ' accepts a drop with Top from 143 to 163, provided Left is within
                                ' 10 px of the anchor's Left.
                                If triangle9_6.Top - ctrl.Top - 53 <= 10 And triangle9_6.Top - ctrl.Top - 53 >= -10 _
                                    And triangle9_6.Left - ctrl.Left <= 10 And triangle9_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping here moves the tile down by 53 px from the
                                        ' anchor. This is the opposite of the upper-neighbour test
                                        ' used by the side attempts.
                                        triangle9_6.Top = ctrl.Top + 53
                                        triangle9_6.Left = ctrl.Left
                                        triangle9_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Left neighbour after a below snap: a placed tile exactly 30 px to the left at the
            ' same Top. Its d side must have couleur 2 or 4, and its number goes into chiffre3d to
            ' be paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour after a below snap: a placed tile exactly 30 px to the right. Its g
            ' side must have couleur 1 or 4, and its number goes into chiffre4g to be paired with
            ' chiffre1d. Here that pair fills row 3, whereas the right attempt put the right
            ' neighbour in row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle9_6.Left + 30 = ctrl3.Left And triangle9_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again for the below attempt, before calcul4 can open.
            For h = 1 To 61 'zéro
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul4 maps its rows as follows: row 1 is chiffre2b with chiffre1h, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4g with chiffre1d. Signs and ordering
            ' follow the same operation rules as the other forms.
            If trg3 = 1 Then 'calcul
                Dim calcul4 As New calculseul
                calcul4.Show()
                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2b
                    calcul4.chiffre2.Text = chiffre1h
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul4.chiffre1.Text = chiffre2b
                        calcul4.chiffre2.Text = chiffre1h
                    Else
                        calcul4.chiffre1.Text = chiffre1h
                        calcul4.chiffre2.Text = chiffre2b
                    End If
                    calcul4.signe1.Text = ":"
                End If
                ' Row 2 comes from the left neighbour in this attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the right neighbour in this attempt.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4g
                        calcul4.chiffre6.Text = chiffre1d
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul4.chiffre5.Text = chiffre4g
                            calcul4.chiffre6.Text = chiffre1d
                        Else
                            calcul4.chiffre5.Text = chiffre1d
                            calcul4.chiffre6.Text = chiffre4g
                        End If
                        calcul4.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and locked, and the total box is locked only when row
                ' 1 stands alone.
                If trd3 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as before, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '______________________________________________________________________________
        '              lambda
        '-------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_6.Top = triangle9_1.Top
            triangle9_6.Left = triangle9_1.Left
        End If
        ' Every mismatch and overlap path has already left through Exit Sub. Only a release that
        ' snapped reaches this point; it increments compteurtriangle once and copies the value
        ' into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'ajout des points
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub

End Class
