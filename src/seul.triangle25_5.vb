' Handles the release of the draggable triangle25_5 tile on Panel1. A right-button release swaps
' it for triangle25_6; any other release tries to attach it to an already placed tile and, on
' success, opens a calculseul window of arithmetic items built from the numbers on the touching
' sides. Placement is tried in three mutually exclusive ways, in order: partner 30 px to the left,
' partner 30 px to the right, then partner 53 px below. Each way scans Panel1 for controls named
' triangleN_M, snaps the tile on a ±10 px match, checks the other sides exactly, and finally
' rejects any overlap with odd-numbered tiles. Each colour or number lookup sets couleur1 or
' chiffre, calls couleur_triangle or chiffrage, then reads couleur or chiffreg/chiffred/chiffreh,
' so that call order must be kept. Any rejection moves the tile onto triangle25_2's position and
' leaves without counting the drop.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button hides this tile and shows triangle25_6 in its place; left button ends the drag.
    ''' The placement logic below does not run after a right release.
    ''' </summary>
    Private Sub triangle25_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_5.MouseUpEvent
        If e.button = 2 Then
            triangle25_5.Visible = False
            triangle25_6.Visible = True
            ' BringToFront puts the replacement tile on top of the panel's z-order, so sibling
            ' controls that overlap it do not draw over it.
            triangle25_6.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown, but every value other than 2 still reaches the
        ' placement logic below, including a release whose button value is neither 1 nor 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are not declared in this method, so they would keep the results of the
        ' previous release. The trg flags mark which anchor way matched; trd and trh mark whether
        ' a second or third row of the calculation window is used.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own operands. chiffre1g is paired with a partner 30 px to the
        ' left, chiffre1d with one 30 px to the right, and chiffre1b with one 53 px below.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 9


        ' First way, partner on the left. The loops build every name from triangle1_2 to
        ' triangle61_6 with even suffixes only, and find each name by walking all of
        ' Panel1.Controls, so only even-numbered tiles can act as partners here.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                With Panel1

                    For Each ctrl In .Controls
                        If ctrl.Name = triangle Then

                            ' A partner must already be placed (Enabled = False) and sit higher
                            ' than one tile height above socle1. For example, if socle1.Top is 500
                            ' and triangle1_1 is 53 high, only controls with Top below 447 count.
                            ' Only the anchor scans apply this height test; the exact side checks
                            ' further on do not.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                ' Mid takes the name from character 9 onward, which is the part
                                ' after "triangle". For "triangle12_4" it gives "12_4", so
                                ' couleur1 becomes "coul12_4d".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                                couleur_triangle()

                                ' Match with a ±10 px tolerance around the point 30 px right of
                                ' the partner. Example: a partner at Top 100, Left 200 gives a
                                ' target of Left 230. A tile dropped at Top 106, Left 235 differs
                                ' by 6 and 5, so it matches and is snapped to Top 100, Left 230.
                                If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left + 30) <= 10 And triangle25_5.Left - (ctrl.Left + 30) >= -10 Then

                                    ' The partner's colour for this side must be 3 or 4. Any other
                                    ' value sends the tile back and ends the handler before a flag
                                    ' is set, so the drop is not counted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                        chiffrage()
                                        ' chiffrage has just filled chiffred from the key in
                                        ' chiffre. The value is copied at once because the later
                                        ' lookups reuse chiffre and chiffred.
                                        chiffre2d = chiffred
                                        ' The tile snaps to exact coordinates. Enabled = False
                                        ' marks it as placed, which is the same test the scans use
                                        ' to recognise partners. The scan does not stop after a
                                        ' match, so the remaining controls are still tested.
                                        triangle25_5.Top = ctrl.Top
                                        triangle25_5.Left = ctrl.Left + 30
                                        triangle25_5.Enabled = False
                                        trg1 = 1

                                    Else
                                        ' Rejection puts the tile on triangle25_2's position and
                                        ' leaves immediately, so no later check, form or counter
                                        ' update runs for this release.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                End With
            Next b

        Next a

        ' Second side for the first way: a partner exactly 30 px to the right. Exact equality
        ' works because the tile was just snapped to whole coordinates taken from a placed tile.
        ' Example: tile at Top 100, Left 230 needs a partner at Top 100, Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    With Panel1

                        For Each ctrl2 In .Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle25_5.Left + 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                        ' Colour 1 or 4 is accepted for this side. A match stores
                                        ' the partner's number for the second row of the
                                        ' calculation and sets trd1.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd1 = 1
                                        Else
                                            ' The tile was disabled when it snapped, so a
                                            ' rejection here must set Enabled back to True as well
                                            ' as moving the tile. Otherwise it would stay marked
                                            ' as placed away from any partner.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    End With
                Next d
            Next c
        End If

        ' Third side for the first way: a partner exactly 53 px lower. Example: tile at Top 100,
        ' Left 230 needs a partner at Top 153, Left 230. A colour of 2 or 4 fills the third row;
        ' any other colour sends the tile back.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    With Panel1

                        For Each ctrl3 In .Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh1 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3
                    End With
                Next g
            Next f
        End If

        ' Overlap check against odd-suffix tiles 1, 3 and 5. This runs whether or not an anchor
        ' matched. Any placed odd tile at exactly the tile's position cancels the drop before the
        ' window opens or the counter changes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                With Panel1

                    For Each ctrl4 In .Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The name test is needed because triangle25_5 is itself an
                                ' odd-suffix tile and is disabled once snapped. Without the test,
                                ' it would always collide with itself.
                                If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                    triangle25_5.Enabled = True
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next ctrl4
                End With
            Next i
        Next h
        ' The calculation window is created and shown first, then its fields are filled. Timer2
        ' and valide.Text are set only when a placement succeeded this way.
        If trg1 = 1 Then

            Dim calcul As calculseul

            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves the sign and operand fields as calculseul sets them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the value that compares greater goes first. Example: chiffre2d =
                ' 3 and chiffre1g = 4 gives chiffre1 = 4 and chiffre2 = 3, so the item reads 4 -
                ' 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts the tile's own
                ' number first.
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
                ' Division uses the same larger-first ordering as subtraction, placing the greater
                ' of the two values as chiffre1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only if a right-hand partner was found. It pairs that
            ' partner's number with chiffre1d using the same four-way choice of sign and order.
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
            ' The third row is filled only if a partner below was found. It pairs chiffre4h with
            ' chiffre1b.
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
            ' Rows without a partner get "/" and a disabled result box, so only the rows that
            ' really touch a partner can be answered.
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
            ' The total box is disabled only when both extra rows are empty, leaving a single
            ' item. With two or three items the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x" next to
            ' each operand. Labels for rows 2 and 3 are set only when those rows exist.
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

        ' Second way, tried only when the first found no anchor: the partner lies 30 px to the
        ' right of the tile. This mirrors the first way, with the "g" colour key and accepted
        ' colours 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    With Panel1

                        For Each ctrl In .Controls
                            If ctrl.Name = triangle Then

                                If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                    couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                    couleur_triangle()

                                    ' Tolerance around the point 30 px left of the partner.
                                    ' Example: a partner at Left 300 gives a target of Left 270,
                                    ' so a drop anywhere from Left 260 to 280 and within 10 px of
                                    ' its Top snaps there.
                                    If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left - 30) <= 10 And triangle25_5.Left - (ctrl.Left - 30) >= -10 Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                            chiffrage()
                                            chiffre2g = chiffreg
                                            triangle25_5.Top = ctrl.Top
                                            triangle25_5.Left = ctrl.Left - 30
                                            triangle25_5.Enabled = False
                                            trg2 = 1
                                            ' gauche is set to 1 in this way only, alongside trg2.
                                            gauche = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl
                    End With
                Next b

            Next a

            ' The remaining side checks for this way: a partner exactly 30 px to the left with a
            ' "d" colour of 3 or 4 fills chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        With Panel1

                            For Each ctrl2 In .Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()
                                        If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd2 = 1
                                            Else
                                                triangle25_5.Top = triangle25_2.Top
                                                triangle25_5.Left = triangle25_2.Left
                                                triangle25_5.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next ctrl2
                        End With
                    Next d
                Next c
            End If

            ' Partner exactly 53 px below, checked the same way as in the first way. A colour of 2
            ' or 4 fills chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        With Panel1

                            For Each ctrl3 In .Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                        couleur_triangle()
                                        If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                                chiffrage()
                                                chiffre4h = chiffreh
                                                trh2 = 1
                                            Else
                                                triangle25_5.Top = triangle25_2.Top
                                                triangle25_5.Left = triangle25_2.Left
                                                triangle25_5.Enabled = True
                                                Exit Sub

                                            End If
                                        End If

                                    End If
                                End If
                            Next ctrl3
                        End With
                    Next g
                Next f
            End If

            ' Same overlap cancellation as before, now applied at the position snapped by the
            ' second way.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    With Panel1

                        For Each ctrl4 In .Controls

                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then

                                    If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                        triangle25_5.Enabled = True
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        Next ctrl4
                    End With
                Next i
            Next h

            ' The window for the second way pairs the right-hand anchor's number chiffre2g with
            ' chiffre1d in the first row.
            If trg2 = 1 Then

                Dim calcul As calculseul

                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction the value that compares greater is written first. Example:
                    ' chiffre2g = 7 and chiffre1d = 9 gives 9 - 7.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If

                ' The second row uses the left-hand partner's number chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third row is identical to the first way's, using chiffre4h and chiffre1b.
                If trh2 = 1 Then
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
                ' Rows without a partner are blanked and locked here, just as in the first way.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                ' The multiplier labels follow the same rules as in the first way, with m3 to m6
                ' tied to this way's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
            ' Third way, tried only when neither side anchor matched: the partner sits 53 px below
            ' the tile, checked with the "h" colour key and accepted colours 2 or 4.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 2 To 6 Step 2
                        triangle = "triangle" + a.ToString + "_" + b.ToString
                        With Panel1

                            For Each ctrl In .Controls
                                If ctrl.Name = triangle Then

                                    If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                        couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                        couleur_triangle()

                                        ' The +53 shifts the comparison so that the target Top is
                                        ' 53 px above the partner. Example: a partner at Top 200
                                        ' and a tile at Top 150 gives 150 - 200 + 53 = 3, which is
                                        ' within ±10, so the tile snaps to Top 147.
                                        If triangle25_5.Top - ctrl.Top + 53 <= 10 And triangle25_5.Top - ctrl.Top + 53 >= -10 And triangle25_5.Left - ctrl.Left <= 10 And triangle25_5.Left - ctrl.Left >= -10 Then

                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                                chiffrage()
                                                chiffre2h = chiffreh
                                                triangle25_5.Top = ctrl.Top - 53
                                                triangle25_5.Left = ctrl.Left
                                                triangle25_5.Enabled = False
                                                trg3 = 1
                                            Else
                                                triangle25_5.Top = triangle25_2.Top
                                                triangle25_5.Left = triangle25_2.Left
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next ctrl
                        End With
                    Next b

                Next a
                ' Left-hand side check for the third way: an exact partner 30 px to the left whose
                ' "d" colour is 3 or 4 fills chiffre3d and sets trd3.
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" + c.ToString + "_" + d.ToString
                            With Panel1

                                For Each ctrl2 In .Controls
                                    If ctrl2.Name = triangle2 Then
                                        If ctrl2.Enabled = False Then
                                            couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                            couleur_triangle()
                                            If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                                If couleur = 3 Or couleur = 4 Then
                                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                                    chiffrage()
                                                    chiffre3d = chiffred
                                                    trd3 = 1
                                                Else
                                                    triangle25_5.Top = triangle25_2.Top
                                                    triangle25_5.Left = triangle25_2.Left
                                                    triangle25_5.Enabled = True
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    End If
                                Next ctrl2
                            End With
                        Next d
                    Next c
                End If
                ' Right-hand side check for the third way: an exact partner 30 px to the right
                ' with a "g" colour of 1 or 4. Any other colour sends the tile back and re-enables
                ' it.
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" + f.ToString + "_" + g.ToString
                            With Panel1

                                For Each ctrl3 In .Controls
                                    If ctrl3.Name = triangle3 Then
                                        If ctrl3.Enabled = False Then
                                            couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                            couleur_triangle()
                                            If triangle25_5.Left + 30 = ctrl3.Left And triangle25_5.Top = ctrl3.Top Then
                                                If couleur = 1 Or couleur = 4 Then
                                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                                    chiffrage()
                                                    chiffre3g = chiffreg
                                                    trd3 = 1
                                                Else
                                                    triangle25_5.Top = triangle25_2.Top
                                                    triangle25_5.Left = triangle25_2.Left
                                                    triangle25_5.Enabled = True
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                    End If
                                Next ctrl3
                            End With
                        Next g
                    Next f
                End If

                ' Overlap cancellation for the position snapped by the third way.
                For h = 1 To 61
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" + h.ToString + "_" + i.ToString
                        With Panel1

                            For Each ctrl4 In .Controls

                                If ctrl4.Name = triangle4 Then
                                    If ctrl4.Enabled = False Then

                                        If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                            triangle25_5.Enabled = True
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            Next ctrl4
                        End With
                    Next i
                Next h

                ' The window for the third way pairs the lower anchor's number chiffre2h with
                ' chiffre1b in the first row.
                If trg3 = 1 Then

                    Dim calcul As calculseul

                    calcul = New calculseul
                    calcul.Show()
                    Timer2.Enabled = True
                    valide.Text = "1"
                    If operation = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                        calcul.signe1.Text = "+"

                    ElseIf operation = 2 Then

                        ' The value that compares greater is written first for subtraction.
                        ' Example: chiffre2h = 2 and chiffre1b = 9 gives 9 - 2.
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = ":"
                    End If

                    ' The second row pairs chiffre3d with chiffre1g when trd3 is set.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "x"

                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = ":"

                        End If

                    End If
                    If trh3 = 1 Then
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

                    ' Rows without a partner are shown as "/" with their result boxes disabled.
                    If trd3 = 0 Then
                        calcul.chiffre3.Text = "/"
                        calcul.chiffre4.Text = "/"
                        calcul.resultat2.Text = "/"
                        calcul.resultat2.Enabled = False

                    End If
                    If trh3 = 0 Then
                        calcul.chiffre5.Text = "/"
                        calcul.chiffre6.Text = "/"
                        calcul.resultat3.Text = "/"
                        calcul.resultat3.Enabled = False

                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calcul.total.Text = "/"
                        calcul.total.Enabled = False

                    End If
                    ' The multiplier labels are set only for rows that are present.
                    If chiffremultiple = 1 Then
                        calcul.m1.Text = nombrechiffre & " x"
                        calcul.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcul.m3.Text = nombrechiffre & " x"
                            calcul.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calcul.m5.Text = nombrechiffre & " x"
                            calcul.m6.Text = nombrechiffre & " x"
                        End If

                    End If

                End If
            End If
        End If
        ' Only releases that matched an anchor and passed every later check reach this point,
        ' because every rejection leaves the handler early. So compteurtriangle counts successful
        ' placements.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor match the tile returns to triangle25_2's position. Enabled needs no reset
        ' here, because it is only cleared when an anchor match also sets a trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_5.Top = triangle25_2.Top
            triangle25_5.Left = triangle25_2.Left
        End If
    End Sub

End Class
