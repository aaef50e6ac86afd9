' Handles the release of the tile triangle49_5 on Panel1. A right release swaps it for
' triangle49_6. Any other release tries to fix the tile against a disabled tile that is already
' placed. It tries, in order, to the right of that tile, then to its left, then above it. Each
' accepted contact checks the colour code of the touching edge and reads that edge's number. Any
' extra neighbours on the left, right or below are checked the same way, and an occupied slot is
' refused. A calculseul window then opens with up to three arithmetic pairs built from this tile's
' edge values and its neighbours' values. The work runs through shared fields: couleur1 or chiffre
' is set before each call to couleur_triangle or chiffrage, and couleur, chiffreg, chiffred or
' chiffreh is read right after.
Imports System.IO.Ports
Partial Public Class seul
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Every rejected placement sends the tile back to the current Top and Left of triangle49_2 and
    ''' exits early. Only an accepted placement reaches the counter update at the end.
    ''' </summary>
    Private Sub triangle49_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_5.MouseUpEvent
        ' Right button hides this tile and shows triangle49_6 in its place. The placement check
        ' below does not run after a right release.
        If e.button = 2 Then
            triangle49_5.Visible = False
            triangle49_6.Visible = True
            triangle49_6.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown. Every release that is not a right release
            ' goes on to the placement check below.
            _mouseDown = False

        End If
        ' These shared flags keep their values between calls, so they are zeroed before each
        ' check. trg1, trg2 and trg3 mark which anchoring mode succeeded. trd and trh mark extra
        ' side and lower neighbours for that mode. The window-building code tests each of them
        ' against 0 and 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own values, paired later with its neighbours' values. chiffre1g
        ' pairs with a neighbour's d value, chiffre1d with a g value, and chiffre1b with an h
        ' value.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 2
        ' Candidate anchors are looked up by name: tiles 1 to 61, with suffixes 2, 4 and 6 only.
        ' That gives 183 names, and each name is matched by scanning every control in Panel1.
        For a = 1 To 61 : For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give the name "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. Only tiles whose Top is more than one
                        ' triangle1_1 height above socle1.Top can serve as anchors. For example,
                        ' with socle1.Top 500 and a height of 50, the anchor's Top must be under
                        ' 450.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' The word "triangle" has eight characters, so Mid from position 9
                            ' returns the part after it. For "triangle12_4" that is "12_4", which
                            ' gives couleur1 = "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read
                            ' immediately after it.
                            couleur_triangle()
                            ' The drop is accepted if it lands within 10 px, on each axis, of the
                            ' slot 30 px to the right of the anchor. For example, an anchor at Top
                            ' 200, Left 100 gives a target Left of 130. A drop at Top 205, Left
                            ' 138 differs by 5 and 8, so it passes.
                            If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left + 30) <= 10 And triangle49_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must carry colour code 3 or 4 to accept the
                                ' contact. Any other code rejects the drop entirely.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the edge to read, and chiffred is read right
                                    ' after the call. It becomes the anchor's value in the first
                                    ' pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly to the target slot. That lets the
                                    ' later neighbour checks compare positions with plain equality
                                    ' instead of a tolerance.
                                    triangle49_5.Top = ctrl.Top
                                    triangle49_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. Later scans by other
                                    ' tiles then treat it as an anchor, and the occupancy check
                                    ' below has to exclude it by name.
                                    triangle49_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch, the tile goes back to triangle49_2's
                                    ' position. Exit Sub skips the window, the counter and the
                                    ' other modes.
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once anchored, the tile looks for a placed tile exactly 30 px to its right. That
        ' neighbour adds a second pair.
        If trg1 = 1 Then
            For c = 1 To 61 : For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here, because the tile was snapped into
                                ' the grid of 30 px horizontal steps.
                                If triangle49_5.Left + 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                    ' The neighbour's g edge must carry code 1 or 4. On any other
                                    ' code the whole placement is undone, and the tile is
                                    ' re-enabled so it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The tile also looks for a placed tile directly below, one 53 px row lower and at the
        ' same Left. That neighbour gives the third pair.
        If trg1 = 1 Then
            For f = 1 To 61 : For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                    ' On the h edge, any of the codes 1 to 4 is accepted. Any
                                    ' other value undoes the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' condition  pas de trous 
        For h = 1 To 61 : For i = 1 To 5 Step 2
                ' The occupancy check scans the suffixes 1, 3 and 5. Those are the names not
                ' searched as anchors above.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A disabled tile already sitting at exactly the same Top and Left
                            ' means the slot is taken. The tile's own name is excluded because it
                            ' was just disabled at its snapped position and would otherwise match
                            ' itself.
                            If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                ' The tile is re-enabled and sent home, so a taken slot leaves
                                ' nothing fixed. No window opens and the counter is not changed.
                                triangle49_5.Enabled = True
                                triangle49_5.Top = triangle49_2.Top
                                triangle49_5.Left = triangle49_2.Left
                                triangle49_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each accepted placement opens its own new calculseul window. Its fields are filled
            ' after Show, using the pairs collected above.
            Dim fe As New calculseul
            fe.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' The operation codes map to signs as follows: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". The first pair is always the anchor's d value against this tile's chiffre1g.
            If operation = 1 Then
                fe.chiffre1.Text = chiffre2d : fe.chiffre2.Text = chiffre1g : fe.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":", the larger value goes first. For example, chiffre2d 5 against
                ' chiffre1g 1 shows "5 - 1". A tie falls to the Else branch and shows chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    fe.chiffre1.Text = chiffre2d : fe.chiffre2.Text = chiffre1g
                Else
                    fe.chiffre1.Text = chiffre1g : fe.chiffre2.Text = chiffre2d
                End If
                fe.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2. The
                ' order of the two factors is therefore picked at random, with roughly even odds.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fe.chiffre1.Text = chiffre2d : fe.chiffre2.Text = chiffre1g
                Else
                    fe.chiffre1.Text = chiffre1g : fe.chiffre2.Text = chiffre2d
                End If
                fe.signe1.Text = "x"


            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fe.chiffre1.Text = chiffre2d : fe.chiffre2.Text = chiffre1g
                Else
                    fe.chiffre1.Text = chiffre1g : fe.chiffre2.Text = chiffre2d
                End If
                fe.signe1.Text = ":"
            End If
            ' The second pair, if found, is the right neighbour's g value against this tile's
            ' chiffre1d. It uses the same per-operation ordering rules as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    fe.chiffre3.Text = chiffre3g : fe.chiffre4.Text = chiffre1d : fe.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fe.chiffre3.Text = chiffre3g : fe.chiffre4.Text = chiffre1d
                    Else
                        fe.chiffre3.Text = chiffre1d : fe.chiffre4.Text = chiffre3g
                    End If
                    fe.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fe.chiffre3.Text = chiffre3g : fe.chiffre4.Text = chiffre1d
                    Else
                        fe.chiffre3.Text = chiffre1d : fe.chiffre4.Text = chiffre3g
                    End If
                    fe.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fe.chiffre3.Text = chiffre3g : fe.chiffre4.Text = chiffre1d
                    Else
                        fe.chiffre3.Text = chiffre1d : fe.chiffre4.Text = chiffre3g
                    End If
                    fe.signe2.Text = ":"
                End If

            End If
            ' The third pair, if found, is the lower neighbour's h value against this tile's
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    fe.chiffre5.Text = chiffre4h : fe.chiffre6.Text = chiffre1b : fe.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fe.chiffre5.Text = chiffre4h : fe.chiffre6.Text = chiffre1b
                    Else
                        fe.chiffre5.Text = chiffre1b : fe.chiffre6.Text = chiffre4h
                    End If
                    fe.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fe.chiffre5.Text = chiffre4h : fe.chiffre6.Text = chiffre1b
                    Else
                        fe.chiffre5.Text = chiffre1b : fe.chiffre6.Text = chiffre4h
                    End If
                    fe.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fe.chiffre5.Text = chiffre4h : fe.chiffre6.Text = chiffre1b
                    Else
                        fe.chiffre5.Text = chiffre1b : fe.chiffre6.Text = chiffre4h
                    End If
                    fe.signe3.Text = ":"
                End If

            End If
            ' A missing side neighbour fills its pair with "/" placeholders and disables that
            ' result field, so nothing can be entered there.
            If trd1 = 0 Then
                fe.chiffre3.Text = "/"
                fe.chiffre4.Text = "/"
                fe.resultat2.Text = "/"
                fe.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                fe.chiffre5.Text = "/"
                fe.chiffre6.Text = "/"
                fe.resultat3.Text = "/"
                fe.resultat3.Enabled = False
            End If

            ' The total field is disabled only when both extra pairs are missing, leaving the
            ' first pair alone.
            If trd1 = 0 And trh1 = 0 Then
                fe.total.Text = "/"
                fe.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets a nombrechiffre & " x" label.
            ' Labels m3 to m6 appear only for pairs that exist.
            If chiffremultiple = 1 Then
                fe.m1.Text = nombrechiffre & " " & "x"
                fe.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    fe.m3.Text = nombrechiffre & " " & "x"
                    fe.m4.Text = nombrechiffre & " " & "x"


                End If
                If trh1 = 1 Then
                    fe.m5.Text = nombrechiffre & " " & "x"
                    fe.m6.Text = nombrechiffre & " " & "x"

                End If
            End If

        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''co gauche
        If trg1 = 0 Then
            ' This mode runs only if no anchor accepted the tile on its left side. It now tries to
            ' fix the tile 30 px to the left of a placed tile.
            For a = 1 To 61 : For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The contact is now on the anchor's g edge. The codes accepted
                                ' are therefore 1 or 4, as in the right-neighbour check of the
                                ' first mode.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same ±10 px window as before, but the target is
                                ' ctrl.Left - 30. For example, an anchor at Left 100 accepts drops
                                ' with Left from 60 to 80.
                                If triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left - 30) <= 10 And triangle49_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g value is stored in chiffre2g. It pairs
                                        ' with this tile's chiffre1d in the window's first pair.
                                        chiffre2g = chiffreg
                                        triangle49_5.Top = ctrl.Top
                                        triangle49_5.Left = ctrl.Left - 30
                                        triangle49_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and only when the
                                        ' anchor is accepted.
                                        gauche = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The tile looks for a placed tile 30 px further left. That tile's d edge must carry
            ' code 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 : For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's d value goes into chiffre3d. It
                                            ' pairs with this tile's chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                For f = 1 To 61 : For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The check below the tile is the same as in the first mode:
                                    ' 53 px lower, any of the codes 1 to 4, with the value stored
                                    ' in chiffre4h.
                                    If triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' condition  pas de trous 
            For h = 1 To 61 : For i = 1 To 5 Step 2
                    ' The occupancy check is repeated for this mode, with the same exclusion of
                    ' the tile's own name.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window az mirrors the first mode with the sides swapped. The first pair is the
            ' anchor's g value against chiffre1d, and the second is the left neighbour's d value
            ' against chiffre1g.
            If trg2 = 1 Then
                Dim az As New calculseul
                az.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    az.chiffre1.Text = chiffre2g : az.chiffre2.Text = chiffre1d : az.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same ordering rule: for "-", chiffre2g 6 against chiffre1d 8 is shown as "8
                    ' - 6".
                    If chiffre2g > chiffre1d Then
                        az.chiffre1.Text = chiffre2g : az.chiffre2.Text = chiffre1d
                    Else
                        az.chiffre1.Text = chiffre1d : az.chiffre2.Text = chiffre2g
                    End If
                    az.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        az.chiffre1.Text = chiffre2g : az.chiffre2.Text = chiffre1d
                    Else
                        az.chiffre1.Text = chiffre1d : az.chiffre2.Text = chiffre2g
                    End If
                    az.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        az.chiffre1.Text = chiffre2g : az.chiffre2.Text = chiffre1d
                    Else
                        az.chiffre1.Text = chiffre1d : az.chiffre2.Text = chiffre2g
                    End If
                    az.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        az.chiffre3.Text = chiffre3d : az.chiffre4.Text = chiffre1g : az.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' The second pair uses the left neighbour's chiffre3d and this tile's
                        ' chiffre1g. The larger value goes first for "-" and ":".
                        If chiffre3d > chiffre1g Then
                            az.chiffre3.Text = chiffre3d : az.chiffre4.Text = chiffre1g
                        Else
                            az.chiffre3.Text = chiffre1g : az.chiffre4.Text = chiffre3d
                        End If
                        az.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            az.chiffre3.Text = chiffre3d : az.chiffre4.Text = chiffre1g
                        Else
                            az.chiffre3.Text = chiffre1g : az.chiffre4.Text = chiffre3d
                        End If
                        az.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            az.chiffre3.Text = chiffre3d : az.chiffre4.Text = chiffre1g
                        Else
                            az.chiffre3.Text = chiffre1g : az.chiffre4.Text = chiffre3d
                        End If
                        az.signe2.Text = ":"
                    End If

                End If
                ' The pair below uses chiffre4h and chiffre1b, with the same rules as in the first
                ' mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        az.chiffre5.Text = chiffre4h : az.chiffre6.Text = chiffre1b : az.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            az.chiffre5.Text = chiffre4h : az.chiffre6.Text = chiffre1b
                        Else
                            az.chiffre5.Text = chiffre1b : az.chiffre6.Text = chiffre4h
                        End If
                        az.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            az.chiffre5.Text = chiffre4h : az.chiffre6.Text = chiffre1b
                        Else
                            az.chiffre5.Text = chiffre1b : az.chiffre6.Text = chiffre4h
                        End If
                        az.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            az.chiffre5.Text = chiffre4h : az.chiffre6.Text = chiffre1b
                        Else
                            az.chiffre5.Text = chiffre1b : az.chiffre6.Text = chiffre4h
                        End If
                        az.signe3.Text = ":"
                    End If

                End If
                ' Missing pairs get the same "/" placeholders and disabled fields as in the first
                ' mode.
                If trd2 = 0 Then
                    az.chiffre3.Text = "/"
                    az.chiffre4.Text = "/"
                    az.resultat2.Text = "/"
                    az.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    az.chiffre5.Text = "/"
                    az.chiffre6.Text = "/"
                    az.resultat3.Text = "/"
                    az.resultat3.Enabled = False
                End If

                ' The total field is disabled only when neither extra pair was found.
                If trd2 = 0 And trh2 = 0 Then
                    az.total.Text = "/"
                    az.total.Enabled = False
                End If

                ' The nombrechiffre labels are written only for pairs that exist.
                If chiffremultiple = 1 Then
                    az.m1.Text = nombrechiffre & " " & "x"
                    az.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        az.m3.Text = nombrechiffre & " " & "x"
                        az.m4.Text = nombrechiffre & " " & "x"


                    End If
                    If trh2 = 1 Then
                        az.m5.Text = nombrechiffre & " " & "x"
                        az.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If
        ' This runs only when neither side anchoring succeeded. It tries to fix the tile one row
        ' above a placed tile, at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 : For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The contact is the anchor's h edge, and any of the codes 1 to 4
                                ' is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is ctrl.Top - 53, with a ±10 px tolerance. For
                                ' example, an anchor at Top 300 and a drop at Top 250 give 250 -
                                ' 300 + 53 = 3, which is within the window.
                                If triangle49_5.Top - ctrl.Top + 53 <= 10 And triangle49_5.Top - ctrl.Top + 53 >= -10 And triangle49_5.Left - ctrl.Left <= 10 And triangle49_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps exactly one 53 px row above the anchor
                                        ' and is disabled as placed.
                                        triangle49_5.Top = ctrl.Top - 53
                                        triangle49_5.Left = ctrl.Left
                                        triangle49_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the raised position, the tile looks for a placed tile exactly 30 px to its
            ' left. That tile's d edge must carry code 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 : For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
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
                For f = 1 To 61 : For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The tile also looks for a placed tile exactly 30 px to its
                                    ' right. That tile's g edge must carry code 1 or 4, and any
                                    ' other code undoes the placement.
                                    If triangle49_5.Left + 30 = ctrl3.Left And triangle49_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs for this mode, excluding the tile's own name.
            For h = 1 To 61 : For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5" Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window fz's first pair is the anchor's h value against this tile's chiffre1b.
            If trg3 = 1 Then
                Dim fz As New calculseul
                fz.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    fz.chiffre1.Text = chiffre2h : fz.chiffre2.Text = chiffre1b : fz.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same ordering for "-": chiffre2h 5 against chiffre1b 2 shows "5 - 2".
                    If chiffre2h > chiffre1b Then
                        fz.chiffre1.Text = chiffre2h : fz.chiffre2.Text = chiffre1b
                    Else
                        fz.chiffre1.Text = chiffre1b : fz.chiffre2.Text = chiffre2h
                    End If
                    fz.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fz.chiffre1.Text = chiffre2h : fz.chiffre2.Text = chiffre1b
                    Else
                        fz.chiffre1.Text = chiffre1b : fz.chiffre2.Text = chiffre2h
                    End If
                    fz.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fz.chiffre1.Text = chiffre2h : fz.chiffre2.Text = chiffre1b
                    Else
                        fz.chiffre1.Text = chiffre1b : fz.chiffre2.Text = chiffre2h
                    End If
                    fz.signe1.Text = ":"
                End If
                ' The second pair uses chiffre3d against chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fz.chiffre3.Text = chiffre3d : fz.chiffre4.Text = chiffre1g : fz.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fz.chiffre3.Text = chiffre3d : fz.chiffre4.Text = chiffre1g
                        Else
                            fz.chiffre3.Text = chiffre1g : fz.chiffre4.Text = chiffre3d
                        End If
                        fz.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fz.chiffre3.Text = chiffre3d : fz.chiffre4.Text = chiffre1g
                        Else
                            fz.chiffre3.Text = chiffre1g : fz.chiffre4.Text = chiffre3d
                        End If
                        fz.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fz.chiffre3.Text = chiffre3d : fz.chiffre4.Text = chiffre1g
                        Else
                            fz.chiffre3.Text = chiffre1g : fz.chiffre4.Text = chiffre3d
                        End If
                        fz.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        fz.chiffre5.Text = chiffre4h : fz.chiffre6.Text = chiffre1b : fz.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fz.chiffre5.Text = chiffre4h : fz.chiffre6.Text = chiffre1b
                        Else
                            fz.chiffre5.Text = chiffre1b : fz.chiffre6.Text = chiffre4h
                        End If
                        fz.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fz.chiffre5.Text = chiffre4h : fz.chiffre6.Text = chiffre1b
                        Else
                            fz.chiffre5.Text = chiffre1b : fz.chiffre6.Text = chiffre4h
                        End If
                        fz.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fz.chiffre5.Text = chiffre4h : fz.chiffre6.Text = chiffre1b
                        Else
                            fz.chiffre5.Text = chiffre1b : fz.chiffre6.Text = chiffre4h
                        End If
                        fz.signe3.Text = ":"
                    End If

                End If
                ' A missing side pair gets "/" placeholders and a disabled result field.
                If trd3 = 0 Then
                    fz.chiffre3.Text = "/"
                    fz.chiffre4.Text = "/"
                    fz.resultat2.Text = "/"
                    fz.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    fz.chiffre5.Text = "/"
                    fz.chiffre6.Text = "/"
                    fz.resultat3.Text = "/"
                    fz.resultat3.Enabled = False
                End If

                ' The total field is disabled only when both extra pairs are absent.
                If trd3 = 0 And trh3 = 0 Then
                    fz.total.Text = "/"
                    fz.total.Enabled = False
                End If
                ' The nombrechiffre labels are written for active pairs only.
                If chiffremultiple = 1 Then
                    fz.m1.Text = nombrechiffre & " " & "x"
                    fz.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        fz.m3.Text = nombrechiffre & " " & "x"
                        fz.m4.Text = nombrechiffre & " " & "x"


                    End If
                    If trh3 = 1 Then
                        fz.m5.Text = nombrechiffre & " " & "x"
                        fz.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If




        ' Each accepted placement in any mode adds one to compteurtriangle and shows the new count
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        End If

        ' If no mode anchored the tile, it returns to triangle49_2's position. Enabled is left
        ' untouched, because only the anchoring branches disable the tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_5.Top = triangle49_2.Top
            triangle49_5.Left = triangle49_2.Left
        End If
    End Sub
End Class
