' Handles the release of the draggable piece triangle32_3 on Panel1. A right click swaps it for
' triangle32_4. Any other release tries to snap it beside or above a disabled triangle control
' when it lands within 10 pixels and the touching edge codes agree. Three placements are tried in
' order (right of an anchor, left of it, then above it), each gated by the earlier flags trg1 and
' trg2. Each placement probes the new neighbours, rejects an exact overlap and, on success, opens
' a calculseul form filled with edge digits and the operator chosen by operation. Edge lookups
' pass through shared form fields: couleur1 is set before couleur_triangle and couleur is read
' after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreh is read after
' it.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each path ends either with the piece snapped and disabled, or moved back to triangle32_2's
    ''' coordinates. The flags and digits used here are form fields shared with couleur_triangle and
    ''' chiffrage, so they are reset before any search starts.
    ''' </summary>
    Private Sub triangle32_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_3.MouseUpEvent

        '****clique droit****
        If e.button = 2 Then
            ' Button value 2 is the right button. This piece is hidden, triangle32_4 is shown and
            ' raised above its siblings, and no placement, counter or calculator work is done.
            triangle32_3.Visible = False
            triangle32_4.Visible = True
            triangle32_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears the drag flag. Any button value other than 1 or 2 still
            ' runs the placement logic below, leaving the flag as it was.
            _mouseDown = False
        End If

        ' Per-attempt flags: trg marks that the piece snapped to an anchor, trd that a side
        ' neighbour's edge was read, and trh that the lower neighbour's edge was read. They must
        ' start at 0 because every later block is chosen by testing them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The dragged piece's own edge digits are fixed at 1 on every release. They are always the
        ' second operand paired with a neighbour's digit in the calculator rows.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1

        ' Placement 1 scans names triangle1_2 to triangle61_6, even suffixes only (2, 4, 6), which
        ' makes 183 names. Each name is matched by a full pass over Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, and only those whose top is
                        ' more than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix. For
                            ' triangle12_4 the suffix is "12_4", so couleur1 becomes "coul12_4d",
                            ' and couleur is read once couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must be within 10 pixels on both axes of the slot 30 pixels
                            ' right of the anchor, at the same top. Example: anchor at Left 100,
                            ' Top 200 and a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 -
                            ' 200 = -5, so the piece snaps to Left 130, Top 200.
                            If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left + 30) <= 10 And triangle32_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d-edge code must be 1 or 4; code 4 is accepted on
                                ' every side in this handler. Any other code sends the piece back
                                ' and ends the handler, so placements 2 and 3 are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built from the same name as couleur1. After
                                    ' chiffrage runs, chiffred holds the anchor's digit, which is
                                    ' kept in chiffre2d as the first operand of the top calculator
                                    ' row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle32_3.Top = ctrl.Top
                                    triangle32_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loops do not stop
                                    ' here, so any later anchor that is also within range repeats
                                    ' this snap and overwrites the position and chiffre2d.
                                    triangle32_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle32_2's
                                    ' coordinates, and Enabled is left as it is.
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    Exit Sub
                                End If



                            End If
                        End If
                    End If
                Next

            Next
        Next

        '*****triangle gauche*******

        If trg1 = 1 Then
            ' Right-hand neighbour probe, run only after a snap. A disabled piece exactly 30
            ' pixels to the right at the same top has its g-edge code checked against 2 or 4.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix selects the neighbour's edge that faces the dragged
                                ' piece, mirroring the d suffix used on the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used instead of the ±10 window, because the
                                ' piece now sits on coordinates copied from its anchor.
                                If triangle32_3.Left + 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                    '***calculs sur le triangle
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of the calculator's
                                        ' middle row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap: the piece
                                        ' returns to triangle32_2 and is re-enabled so it can be
                                        ' dragged again. trg1 stays 1, but Exit Sub skips the
                                        ' calculator and the counter.
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        triangle32_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '****triangle haut****
        If trg1 = 1 Then
            ' Lower neighbour probe: a disabled piece 53 pixels lower on screen, at the same left,
            ' must carry code 3 or 4 on its h edge.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then
                                    '***calculs sur le triangle
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the bottom calculator row. The second
                                        ' placement writes the same field.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        triangle32_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '***triangle7 milieu***

        For h = 1 To 61 Step 1
            ' Overlap check over the odd suffixes (1, 3, 5), which the anchor scans never visit. A
            ' disabled piece at exactly the same Top and Left sends this piece back. The check
            ' runs whether or not a snap happened, and exiting here also skips placements 2 and 3.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle32_3 itself is among these
                            ' names, and once snapped it is disabled at its own position, so it
                            ' would always match itself.
                            If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                triangle32_3.Enabled = True
                                triangle32_3.Top = triangle32_2.Top
                                triangle32_3.Left = triangle32_2.Left
                                triangle32_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '***calculette gauche***

        If trg1 = 1 Then

            ' A new calculseul form is created and shown on each successful placement, then filled
            ' through its controls. The row fields are written after Show, so they appear once
            ' this handler returns.
            Dim calculette As New calculseul()
            calculette.Show()

            '***les chiffres du haut**
            If operation = 1 Then
                ' operation picks the operator for every row: 1 adds in a fixed order, 2 subtracts
                ' and 4 divides with the larger value first, and 3 multiplies in random order.
                calculette.chiffre1.Text = chiffre2d
                calculette.chiffre2.Text = chiffre1g
                calculette.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 and chiffre1g = 1 shows 5 - 1. On a tie the Else branch
                ' runs, which shows the same value in both places anyway.
                If chiffre2d > chiffre1g Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields only 1 or 2
                ' and decides which operand is displayed first.
                Randomize()
                mul = Int((2) * Rnd() + (1))
                If mul = 1 Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction; for example 6 and 1
                ' appear as 6 : 1.
                If chiffre2d > chiffre1g Then
                    calculette.chiffre1.Text = chiffre2d
                    calculette.chiffre2.Text = chiffre1g
                Else
                    calculette.chiffre1.Text = chiffre1g
                    calculette.chiffre2.Text = chiffre2d
                End If
                calculette.signe1.Text = ":"
            End If

            '***les chiffres du milieu****
            If trd1 = 1 Then
                If operation = 1 Then
                    calculette.chiffre3.Text = chiffre3g
                    calculette.chiffre4.Text = chiffre1d
                    calculette.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering again, so with chiffre3g = 2 and chiffre1d = 1 the row
                    ' reads 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + (1))
                    If mul = 1 Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculette.chiffre3.Text = chiffre3g
                        calculette.chiffre4.Text = chiffre1d
                    Else
                        calculette.chiffre3.Text = chiffre1d
                        calculette.chiffre4.Text = chiffre3g
                    End If
                    calculette.signe2.Text = ":"
                End If
            End If

            '***les chiffres du bas****

            If trh1 = 1 Then
                If operation = 1 Then
                    calculette.chiffre5.Text = chiffre4h
                    calculette.chiffre6.Text = chiffre1b
                    calculette.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + (1))
                    If mul = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                    Else
                        calculette.chiffre5.Text = chiffre1b
                        calculette.chiffre6.Text = chiffre4h
                    End If
                    calculette.signe3.Text = ":"
                End If
            End If

            '****calculs inutilisés****
            If trd1 = 0 Then
                calculette.chiffre3.Text = "/"
                calculette.chiffre4.Text = "/"
                calculette.resultat2.Text = "/"
                calculette.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculette.chiffre5.Text = "/"
                calculette.chiffre6.Text = "/"
                calculette.resultat3.Text = "/"
                calculette.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are empty. With one extra row it
            ' stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculette.total.Text = "/"
                calculette.total.Enabled = False
            End If

            '***affichage des multiplicateurs***

            If chiffremultiple = 1 Then
                calculette.m1.Text = nombrechiffre & " x"
                calculette.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculette.m3.Text = nombrechiffre & " x"
                    calculette.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculette.m5.Text = nombrechiffre & " x"
                    calculette.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '***calculette droite****
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor filter is the same as in placement 1: disabled and with
                            ' its top more than one triangle1_1 height above socle1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 pixel window is centred on ctrl.Left - 30. Example:
                                ' anchor Left 100 and a drop at Left 62 give 62 - 70 = -8, which
                                ' is in range, so the piece snaps to Left 70.
                                If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left - 30) <= 10 And triangle32_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of the top row for
                                        ' this placement.
                                        chiffre2g = chiffreg
                                        triangle32_3.Top = ctrl.Top
                                        triangle32_3.Left = ctrl.Left - 30
                                        triangle32_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this placement path.
                                        gauche = 1
                                    Else
                                        ' A mismatching anchor edge returns the piece and ends the
                                        ' handler, so placement 3 is never tried.
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            '*****triangle gauche*******

            If trg2 = 1 Then
                ' Left neighbour probe: a disabled piece exactly 30 pixels further left at the
                ' same top must show 1 or 4 on its d edge. Its digit goes to chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                        '***calculs sur le triangle
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in placement 1, a failed neighbour match
                                            ' re-enables the piece at triangle32_2's position and
                                            ' exits before the calculator.
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '****triangle haut****
            If trg2 = 1 Then
                ' Lower neighbour probe, identical to placement 1's, writing chiffre4h and trh2.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then

                                        '***calculs sur le triangle
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***triangle7 milieu***

            For h = 1 To 61 Step 1
                ' The overlap rejection is repeated for the position this placement produced. It
                ' also runs when no anchor was found.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                    triangle32_3.Enabled = True
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    triangle32_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            '***calculette gauche***

            If trg2 = 1 Then

                ' Calculator for placement 2. The top row pairs the anchor's g digit chiffre2g
                ' with the piece's chiffre1d, mirroring placement 1.
                Dim calculette As New calculseul()
                calculette.Show()

                '***les chiffres du haut**
                If operation = 1 Then
                    calculette.chiffre1.Text = chiffre2g
                    calculette.chiffre2.Text = chiffre1d
                    calculette.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, e.g. chiffre2g = 4 against chiffre1d = 1
                    ' reads 4 - 1.
                    If chiffre2g > chiffre1d Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d
                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + (1))
                    If mul = 1 Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d
                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculette.chiffre1.Text = chiffre2g
                        calculette.chiffre2.Text = chiffre1d
                    Else
                        calculette.chiffre1.Text = chiffre1d
                        calculette.chiffre2.Text = chiffre2g
                    End If
                    calculette.signe1.Text = ":"
                End If

                '***les chiffres du milieu****
                If trd2 = 1 Then
                    ' The middle row uses the left neighbour's d digit chiffre3d against
                    ' chiffre1g.
                    If operation = 1 Then
                        calculette.chiffre3.Text = chiffre3d
                        calculette.chiffre4.Text = chiffre1g
                        calculette.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + (1))
                        If mul = 1 Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = ":"
                    End If
                End If

                '***les chiffres du bas****

                If trh2 = 1 Then
                    ' The bottom row uses chiffre4h and chiffre1b exactly as placement 1 does.
                    If operation = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                        calculette.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + (1))
                        If mul = 1 Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = ":"
                    End If
                End If

                '****calculs inutilisés****
                If trd2 = 0 Then
                    calculette.chiffre3.Text = "/"
                    calculette.chiffre4.Text = "/"
                    calculette.resultat2.Text = "/"
                    calculette.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculette.chiffre5.Text = "/"
                    calculette.chiffre6.Text = "/"
                    calculette.resultat3.Text = "/"
                    calculette.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculette.total.Text = "/"
                    calculette.total.Enabled = False
                End If

                '***affichage des multiplicateurs***

                If chiffremultiple = 1 Then
                    calculette.m1.Text = nombrechiffre & " x"
                    calculette.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculette.m3.Text = nombrechiffre & " x"
                        calculette.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculette.m5.Text = nombrechiffre & " x"
                        calculette.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        '***calculette du bas ****

        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on Top = ctrl.Top - 53. Example: anchor
                                ' Top 200 and a drop at Top 150 give 150 - 200 + 53 = 3, within
                                ' ±10, so the piece snaps to Top 147 and the anchor's Left.
                                If triangle32_3.Top - ctrl.Top + 53 <= 10 And triangle32_3.Top - ctrl.Top + 53 >= -10 And triangle32_3.Left - ctrl.Left <= 10 And triangle32_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first operand of the top row for
                                        ' this placement.
                                        chiffre2h = chiffreh
                                        triangle32_3.Top = ctrl.Top - 53
                                        triangle32_3.Left = ctrl.Left
                                        triangle32_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            '*****triangle gauche*******

            If trg3 = 1 Then
                ' Left neighbour probe: a disabled piece exactly 30 pixels left at the same top
                ' must show 1 or 4 on its d edge. Its digit goes to chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                        '***calculs sur le triangle
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '****triangle gauche****
            If trg3 = 1 Then
                ' Right neighbour probe: a piece 30 pixels right at the same top must show 2 or 4
                ' on its g edge. It stores its digit in chiffre3g and also sets trd3, so either
                ' side neighbour turns on the middle row.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_3.Left + 30 = ctrl3.Left And triangle32_3.Top = ctrl3.Top Then
                                        '***calculs sur le triangle
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***triangle7 milieu***

            For h = 1 To 61 Step 1
                ' Overlap rejection for the position chosen by placement 3.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                    triangle32_3.Enabled = True
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    triangle32_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '***calculette du haut***

            If trg3 = 1 Then

                ' Calculator for placement 3. The top row pairs the anchor's h digit chiffre2h
                ' with chiffre1b.
                Dim calculette As New calculseul()
                calculette.Show()

                '***les chiffres du haut**
                If operation = 1 Then
                    calculette.chiffre1.Text = chiffre2h
                    calculette.chiffre2.Text = chiffre1b
                    calculette.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + (1))
                    If mul = 1 Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculette.chiffre1.Text = chiffre2h
                        calculette.chiffre2.Text = chiffre1b
                    Else
                        calculette.chiffre1.Text = chiffre1b
                        calculette.chiffre2.Text = chiffre2h
                    End If
                    calculette.signe1.Text = ":"
                End If

                '***les chiffres du milieu****
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre3.Text = chiffre3d
                        calculette.chiffre4.Text = chiffre1g
                        calculette.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + (1))
                        If mul = 1 Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculette.chiffre3.Text = chiffre3d
                            calculette.chiffre4.Text = chiffre1g
                        Else
                            calculette.chiffre3.Text = chiffre1g
                            calculette.chiffre4.Text = chiffre3d
                        End If
                        calculette.signe2.Text = ":"
                    End If
                End If

                '***les chiffres du bas****

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculette.chiffre5.Text = chiffre4h
                        calculette.chiffre6.Text = chiffre1b
                        calculette.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + (1))
                        If mul = 1 Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculette.chiffre5.Text = chiffre4h
                            calculette.chiffre6.Text = chiffre1b
                        Else
                            calculette.chiffre5.Text = chiffre1b
                            calculette.chiffre6.Text = chiffre4h
                        End If
                        calculette.signe3.Text = ":"
                    End If
                End If

                '****calculs inutilisés****
                If trd3 = 0 Then
                    calculette.chiffre3.Text = "/"
                    calculette.chiffre4.Text = "/"
                    calculette.resultat2.Text = "/"
                    calculette.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculette.chiffre5.Text = "/"
                    calculette.chiffre6.Text = "/"
                    calculette.resultat3.Text = "/"
                    calculette.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculette.total.Text = "/"
                    calculette.total.Enabled = False
                End If

                '***affichage des multiplicateurs***

                If chiffremultiple = 1 Then
                    calculette.m1.Text = nombrechiffre & " x"
                    calculette.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculette.m3.Text = nombrechiffre & " x"
                        calculette.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculette.m5.Text = nombrechiffre & " x"
                        calculette.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        '*****compteur*****
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one of trg1, trg2 and trg3 can be 1, because each later placement needs the
            ' earlier flags at 0. Every rejection exits before reaching this point, so the counter
            ' rises by exactly one per accepted drop.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        '****valeur initial du triangle****
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement found an anchor, so the piece returns to triangle32_2's coordinates
            ' without being counted and stays enabled.
            triangle32_3.Top = triangle32_2.Top
            triangle32_3.Left = triangle32_2.Left

        End If

    End Sub
End Class
