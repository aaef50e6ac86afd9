' Handles the release of the draggable tile triangle19_3 on Panel1. It tries to snap the tile
' against an already placed tile and checks that the touching edges carry compatible colour codes.
' On success it opens a calculseul sheet with up to three arithmetic exercises, built from the
' numbers on those edges. Three placements are tried in a fixed order, each only if the earlier
' ones failed: 30 px right of an anchor, 30 px left of one, then 53 px above one. For every
' candidate, a key (couleur1 or chiffre) is built from the control name, then couleur_triangle or
' chiffrage is called and the shared couleur, chiffred, chiffreg or chiffreh is read straight
' after. A colour mismatch or an overlap sends the tile back to triangle19_2's position and jumps
' to fin; a successful snap bumps compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over the tile. The drop position comes from the tile's
    ''' current Top and Left, not from e; e is only used for its button value.
    ''' </summary>
    Private Sub triangle19_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_3.MouseUpEvent
        ' A right click replaces this tile with triangle19_4, brought to the front. The placement
        ' checks below do not run for triangle19_3.
        If e.button = 2 Then
            triangle19_3.Visible = False
            triangle19_4.Visible = True
            triangle19_4.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 falls through to the placement checks, not only the left one.
        ' Only button 1 clears _mouseDown.
        If e.button = 1 Then : _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which of the three anchor placements succeeded. The trd and
        ' trh flags record whether a side neighbour and a lower neighbour also matched. They are
        ' shared fields, so they are cleared on every release; otherwise the previous drop's
        ' result would carry into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own edge numbers. chiffre1g is paired with a neighbour on the tile's left,
        ' chiffre1d with one on its right and chiffre1b with one below it.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1b = 2


        ' Placement 1 scans every name triangle{a}_{b} with a from 1 to 61 and b in 2, 4, 6. Only
        ' even-suffixed tiles are anchor candidates, so triangle19_3 never matches itself here.
        ' Example: a = 7 and b = 4 give triangle7_4.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 183 candidate names is looked up by walking all of Panel1.Controls.
                ' A name with no control matches nothing and is skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed (Enabled = False) count as anchors. Their Top
                        ' must also lie above socle1.Top minus one tile height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle". So
                            ' triangle7_4 gives couleur1 = "coul7_4d", the key for that tile's d
                            ' edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' before it.
                            couleur_triangle()

                            ' Snap tolerance: the drop must lie within 10 px, both vertically and
                            ' horizontally, of the spot 30 px right of the anchor and level with
                            ' it. Example: with the anchor at Left 100, Top 200, a drop at Left
                            ' 137, Top 195 passes (137-130 = 7, 195-200 = -5).
                            If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left + 30) <= 10 And triangle19_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d edge, codes 1 and 4 are accepted. The other
                                ' edge checks use 2 or 3 in place of 1, and every edge accepts 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre reuses the same key as couleur1. The number for that
                                    ' edge is then taken from chiffred just after this call.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The position is copied from the anchor, not kept from the
                                    ' drop point. The exact-equality neighbour tests below rely on
                                    ' this.
                                    triangle19_3.Top = ctrl.Top
                                    triangle19_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Any rejection after this
                                    ' point must set Enabled back to True so the tile can be
                                    ' dragged again.
                                    triangle19_3.Enabled = False
                                    ' trg1 = 1 lets the side and bottom scans run and keeps
                                    ' placements 2 and 3 from being tried.
                                    trg1 = 1
                                Else : triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    GoTo fin
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Side check for placement 1: look for a placed tile exactly 30 px further right at the
        ' same Top. Unlike the anchor test, this one needs exact coordinates, which the snap above
        ' provides.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is read here, since that edge meets the
                                ' tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the tile snapped at Left 130, Top 200, a placed
                                ' tile at Left 160, Top 200 qualifies.
                                If triangle19_3.Left + 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for row 2 of the sheet, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Bottom check: a placed tile whose Top is exactly 53 px lower at the same Left, read on
        ' its h edge with codes 3 or 4. Example: a tile at Top 200 looks for a neighbour at Top
        ' 253.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' Kept for row 3 of the sheet, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not the tile snapped. It walks the odd-suffixed names
        ' (_1, _3, _5) and rejects the drop if any placed one sits at exactly the same Top and
        ' Left.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself. Once snapped it is
                            ' disabled and would otherwise always match its own position.
                            If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                triangle19_3.Enabled = True
                                triangle19_3.Top = triangle19_2.Top
                                triangle19_3.Left = triangle19_2.Left
                                triangle19_3.Enabled = True
                                GoTo fin
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise sheet for placement 1. Row 1 always pairs the anchor's d number with
        ' chiffre1g; rows 2 and 3 are filled only when their flags were set.
        If trg1 = 1 Then
            Dim feuille As calculseul
            feuille = New calculseul()
            ' Show does not block, so the handler keeps running and fills the labels after the
            ' sheet is already on screen.
            feuille.Show()

            ' operation picks the exercise type. 1 keeps the neighbour's number first with "+". 2
            ' and 4 put the larger number first for "-" and ":". 3 picks a random order for "x".
            If operation = 1 Then
                feuille.chiffre1.Text = chiffre2d
                feuille.chiffre2.Text = chiffre1g
                feuille.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 2 show 3 then 2. When the two are equal
                ' the else branch runs, which shows the same digits.
                If chiffre2d > chiffre1g Then
                    feuille.chiffre1.Text = chiffre2d
                    feuille.chiffre2.Text = chiffre1g
                Else : feuille.chiffre1.Text = chiffre1g
                    feuille.chiffre2.Text = chiffre2d
                End If
                feuille.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is either 1 or 2. Example: Rnd = 0.7 gives Int(2.4) = 2,
                ' which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    feuille.chiffre1.Text = chiffre2d
                    feuille.chiffre2.Text = chiffre1g
                Else
                    feuille.chiffre1.Text = chiffre1g
                    feuille.chiffre2.Text = chiffre2d
                End If
                feuille.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    feuille.chiffre1.Text = chiffre2d
                    feuille.chiffre2.Text = chiffre1g
                Else : feuille.chiffre1.Text = chiffre1g
                    feuille.chiffre2.Text = chiffre2d
                End If
                feuille.signe1.Text = ":"


            End If

            ' Row 2 for placement 1 pairs the right-hand neighbour's g number with the tile's own
            ' chiffre1d, using the same ordering rule per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    feuille.chiffre3.Text = chiffre3g
                    feuille.chiffre4.Text = chiffre1d
                    feuille.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        feuille.chiffre3.Text = chiffre3g
                        feuille.chiffre4.Text = chiffre1d
                    Else : feuille.chiffre3.Text = chiffre1d
                        feuille.chiffre4.Text = chiffre3g
                    End If
                    feuille.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, so two rows on one sheet
                    ' can come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille.chiffre3.Text = chiffre3g
                        feuille.chiffre4.Text = chiffre1d
                    Else
                        feuille.chiffre3.Text = chiffre1d
                        feuille.chiffre4.Text = chiffre3g
                    End If
                    feuille.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        feuille.chiffre3.Text = chiffre3g
                        feuille.chiffre4.Text = chiffre1d
                    Else : feuille.chiffre3.Text = chiffre1d
                        feuille.chiffre4.Text = chiffre3g
                    End If
                    feuille.signe2.Text = ":"


                End If
            End If

            ' Row 3 pairs the lower neighbour's h number with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    feuille.chiffre5.Text = chiffre4h
                    feuille.chiffre6.Text = chiffre1b
                    feuille.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        feuille.chiffre5.Text = chiffre4h
                        feuille.chiffre6.Text = chiffre1b

                    Else : feuille.chiffre5.Text = chiffre1b
                        feuille.chiffre6.Text = chiffre4h
                    End If
                    feuille.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille.chiffre5.Text = chiffre4h
                        feuille.chiffre6.Text = chiffre1b
                    Else
                        feuille.chiffre5.Text = chiffre1b
                        feuille.chiffre6.Text = chiffre4h
                    End If
                    feuille.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        feuille.chiffre5.Text = chiffre4h
                        feuille.chiffre6.Text = chiffre1b

                    Else : feuille.chiffre5.Text = chiffre1b
                        feuille.chiffre6.Text = chiffre4h
                    End If
                    feuille.signe3.Text = ":"

                End If
            End If



            ' A row with no matched neighbour shows "/" in every box, and its answer box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                feuille.chiffre3.Text = "/"
                feuille.chiffre4.Text = "/"
                feuille.resultat2.Text = "/"
                feuille.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                feuille.chiffre5.Text = "/"
                feuille.chiffre6.Text = "/"
                feuille.resultat3.Text = "/"
                feuille.resultat3.Enabled = False
            End If

            ' total stays usable only when at least one of rows 2 or 3 was filled.
            If trd1 = 0 And trh1 = 0 Then
                feuille.total.Text = "/"
                feuille.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' Row 1's labels are always set this way; rows 2 and 3 only when they were filled.
            If chiffremultiple = 1 Then
                feuille.m1.Text = nombrechiffre & " " & "x"
                feuille.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    feuille.m3.Text = nombrechiffre & " " & "x"
                    feuille.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    feuille.m5.Text = nombrechiffre & " " & "x"
                    feuille.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If


        ' Placement 2 is tried only when placement 1 found no anchor. Here the tile sits 30 px
        ' left of the anchor, so the anchor's g edge meets the tile and pairs with chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 px tolerance, now around the spot 30 px left of the
                                ' anchor. Example: with the anchor at Left 100, a drop at Left 75
                                ' passes (75-70 = 5).
                                If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left - 30) <= 10 And triangle19_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle19_3.Top = ctrl.Top
                                        triangle19_3.Left = ctrl.Left - 30
                                        triangle19_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set only on this path. This
                                        ' handler never clears it.
                                        gauche = 1
                                    Else : triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Side check for placement 2: a placed tile exactly 30 px left of the snapped tile,
            ' read on its d edge with codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row 2, where it is paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same bottom rule as in placement 1, writing the same chiffre4h that row 3 uses.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap rejection as before, applied to the placement-2 position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    GoTo fin
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sheet for placement 2. Row 1 pairs the anchor's g number with chiffre1d, row 2 the
            ' left neighbour's d number with chiffre1g, and row 3 the lower neighbour's h number
            ' with chiffre1b.
            If trg2 = 1 Then
                Dim feuille As calculseul
                feuille = New calculseul()
                feuille.Show()

                If operation = 1 Then
                    feuille.chiffre1.Text = chiffre2g
                    feuille.chiffre2.Text = chiffre1d
                    feuille.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 9 fail the test, so 9 is shown first
                    ' and 7 second.
                    If chiffre2g > chiffre1d Then
                        feuille.chiffre1.Text = chiffre2g
                        feuille.chiffre2.Text = chiffre1d
                    Else : feuille.chiffre1.Text = chiffre1d
                        feuille.chiffre2.Text = chiffre2g
                    End If
                    feuille.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille.chiffre1.Text = chiffre2g
                        feuille.chiffre2.Text = chiffre1d
                    Else
                        feuille.chiffre1.Text = chiffre1d
                        feuille.chiffre2.Text = chiffre2g
                    End If
                    feuille.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        feuille.chiffre1.Text = chiffre2g
                        feuille.chiffre2.Text = chiffre1d
                    Else : feuille.chiffre1.Text = chiffre1d
                        feuille.chiffre2.Text = chiffre2g
                    End If
                    feuille.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        feuille.chiffre3.Text = chiffre3d
                        feuille.chiffre4.Text = chiffre1g
                        feuille.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g

                        Else : feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g
                        Else
                            feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g

                        Else : feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        feuille.chiffre5.Text = chiffre4h
                        feuille.chiffre6.Text = chiffre1b
                        feuille.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b

                        Else : feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b
                        Else
                            feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b

                        Else : feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = ":"

                    End If
                End If

                ' Blanking follows the same rules as in placement 1, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    feuille.chiffre3.Text = "/"
                    feuille.chiffre4.Text = "/"
                    feuille.resultat2.Text = "/"
                    feuille.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    feuille.chiffre5.Text = "/"
                    feuille.chiffre6.Text = "/"
                    feuille.resultat3.Text = "/"
                    feuille.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    feuille.total.Text = "/"
                    feuille.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    feuille.m1.Text = nombrechiffre & " " & "x"
                    feuille.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        feuille.m3.Text = nombrechiffre & " " & "x"
                        feuille.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        feuille.m5.Text = nombrechiffre & " " & "x"
                        feuille.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If


            End If
        End If


        ' Placement 3 is tried only when both side placements failed. The tile sits 53 px above a
        ' placed anchor, and the anchor's h edge meets the tile's bottom.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Tests the spot 53 px above the anchor: Top - (ctrl.Top - 53) and
                                ' the Left difference must each be within ±10. Example: with the
                                ' anchor at Top 300, a drop at Top 240 gives 240-300+53 = -7,
                                ' which passes.
                                If triangle19_3.Top - ctrl.Top + 53 <= 10 And triangle19_3.Top - ctrl.Top + 53 >= -10 And triangle19_3.Left - ctrl.Left <= 10 And triangle19_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h number becomes row 1's first candidate
                                        ' operand, paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        ' Snapping exactly 53 px above the anchor lets the
                                        ' exact-coordinate side checks below match.
                                        triangle19_3.Top = ctrl.Top - 53
                                        triangle19_3.Left = ctrl.Left
                                        triangle19_3.Enabled = False
                                        trg3 = 1
                                    Else : triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        GoTo fin
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Both side neighbours are checked in placement 3: the left one on its d edge, then
            ' the right one on its g edge. A match on either side sets the same flag, trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right-hand neighbour must sit at exactly Left + 30 and is read on its g edge
            ' with codes 2 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle19_3.Left + 30 = ctrl3.Left And triangle19_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            GoTo fin
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rejection for the placement-3 position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    GoTo fin
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sheet for placement 3. Row 1 pairs the anchor's h number with chiffre1b. When trd3
            ' is 1, row 2 is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim feuille As calculseul
                feuille = New calculseul()
                feuille.Show()

                If operation = 1 Then
                    feuille.chiffre1.Text = chiffre2h
                    feuille.chiffre2.Text = chiffre1b
                    feuille.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        feuille.chiffre1.Text = chiffre2h
                        feuille.chiffre2.Text = chiffre1b

                    Else : feuille.chiffre1.Text = chiffre1b
                        feuille.chiffre2.Text = chiffre2h
                    End If
                    feuille.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        feuille.chiffre1.Text = chiffre2h
                        feuille.chiffre2.Text = chiffre1b
                    Else
                        feuille.chiffre1.Text = chiffre1b
                        feuille.chiffre2.Text = chiffre2h
                    End If
                    feuille.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        feuille.chiffre1.Text = chiffre2h
                        feuille.chiffre2.Text = chiffre1b

                    Else : feuille.chiffre1.Text = chiffre1b
                        feuille.chiffre2.Text = chiffre2h
                    End If
                    feuille.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        feuille.chiffre3.Text = chiffre3d
                        feuille.chiffre4.Text = chiffre1g
                        feuille.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g

                        Else : feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g
                        Else
                            feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            feuille.chiffre3.Text = chiffre3d
                            feuille.chiffre4.Text = chiffre1g

                        Else : feuille.chiffre3.Text = chiffre1g
                            feuille.chiffre4.Text = chiffre3d
                        End If
                        feuille.signe2.Text = ":"

                    End If
                End If
                ' Nothing in this handler sets trh3 after it is cleared at the start.
                If trh3 = 1 Then

                    If operation = 1 Then
                        feuille.chiffre5.Text = chiffre4h
                        feuille.chiffre6.Text = chiffre1b
                        feuille.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b

                        Else : feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b
                        Else
                            feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            feuille.chiffre5.Text = chiffre4h
                            feuille.chiffre6.Text = chiffre1b

                        Else : feuille.chiffre5.Text = chiffre1b
                            feuille.chiffre6.Text = chiffre4h
                        End If
                        feuille.signe3.Text = ":"

                    End If
                End If

                ' Blanking for placement 3 follows the same pattern, driven by trd3 and trh3.
                If trd3 = 0 Then
                    feuille.chiffre3.Text = "/"
                    feuille.chiffre4.Text = "/"
                    feuille.resultat2.Text = "/"
                    feuille.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    feuille.chiffre5.Text = "/"
                    feuille.chiffre6.Text = "/"
                    feuille.resultat3.Text = "/"
                    feuille.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    feuille.total.Text = "/"
                    feuille.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    feuille.m1.Text = nombrechiffre & " " & "x"
                    feuille.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        feuille.m3.Text = nombrechiffre & " " & "x"
                        feuille.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        feuille.m5.Text = nombrechiffre & " " & "x"
                        feuille.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If


        ' Reached only when no rejection jumped to fin. Any successful anchor counts as one placed
        ' tile, and the new total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was within tolerance for any of the three placements. The tile returns to
        ' triangle19_2's position, still enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle19_3.Top = triangle19_2.Top
            triangle19_3.Left = triangle19_2.Left

        End If

' Every rejection lands here, past the counter update, so a refused drop is never counted.
fin:    '---------------------------------------------------------------------------------

    End Sub

End Class
