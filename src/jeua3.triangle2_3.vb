' Handles the release of the draggable tile triangle2_3 on Panel1. On a left release it tries to
' snap the tile beside or above a tile already placed, checks that the sides that touch carry
' matching colours, and on success opens a calculseul form holding the number pair for each
' touching side. Placed tiles are the disabled ones; the code finds them by building names
' "triangleN_M" and searching Panel1.Controls for each name. Three placements are tried in order
' (right of a neighbour, left of it, then above it), and each later one runs only if the earlier
' ones failed. Form-level fields carry the state between steps: the tr* flags, couleur and the
' chiffre* values read back after couleur_triangle and chiffrage, plus operation and
' chiffremultiple, which decide how calculseul is filled.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs once per release. Any colour mismatch or overlap sends the tile back to triangle2_2's
    ''' Top/Left and leaves the handler early, before the counter at the end is touched. The tile
    ''' counts as placed only when one of trg1, trg2 or trg3 ends at 1.
    ''' </summary>
    Private Sub triangle2_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_3.MouseUpEvent
        ' A right-button release swaps this tile for triangle2_4 and brings that one to the front.
        ' The snapping code below does not run.
        If e.button = 2 Then
            triangle2_3.Visible = False
            triangle2_4.Visible = True
            triangle2_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. Any button other than 2 still goes on into the
        ' snapping code below.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared here, so they keep their values between releases and must
        ' be cleared first. trg1/trg2/trg3 record which placement succeeded; the d and h flags
        ' record whether a second and third side also touched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own side values. chiffre1g is paired with a neighbour on its left, chiffre1d
        ' with one on its right, and chiffre1b with one below it.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 2


        ' First placement: look for a placed tile that triangle2_3 was dropped just to the right
        ' of. Names run triangle1_2 … triangle61_6, using suffixes 2, 4 and 6 only.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each generated name is matched against every control on Panel1, so the cost is
                ' 183 names times the number of controls.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled tiles count as anchors, and only those whose Top lies more
                        ' than one triangle1_1 height above socle1's top. For example, with
                        ' socle1.Top 500 and a height of 53, the anchor's Top must be below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur is read after
                            ' couleur_triangle runs on this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap window of ±10 pixels around the spot 30 px right of the anchor.
                            ' For an anchor at Top 100, Left 200, a drop at Top 105, Left 236
                            ' passes (differences 5 and 6) and snaps to Top 100, Left 230.
                            If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left + 30) <= 10 And triangle2_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side is accepted only with couleur 1 or 4.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    ' chiffred is read after chiffrage runs on the same "coul…d"
                                    ' name, giving the anchor's value on the side that touches
                                    ' this tile's left.
                                    chiffre2d = chiffred

                                    triangle2_3.Top = ctrl.Top
                                    triangle2_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Every scan in this
                                    ' handler treats disabled tiles as placed pieces.
                                    triangle2_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The colour does not match, so the tile goes back to
                                    ' triangle2_2's position. Exit Sub stops the scan at the first
                                    ' mismatching anchor inside the window.
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next

            Next
        Next


        ' Once snapped, look for a second placed tile exactly 30 px further right. Exact equality
        ' is enough because the snap set Top and Left to exact values.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle2_3.Left + 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                    ' A neighbour on the right touches with its g side, so colours
                                    ' 3 or 4 are accepted there.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value is paired later with chiffre1d, this tile's
                                        ' right-side value.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching side with the wrong colour undoes the whole
                                        ' placement, including the snap just made. The tile is
                                        ' re-enabled so it can be dragged again.
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Third side: a placed tile exactly 53 px below with the same Left touches this tile's
        ' bottom. Its h side must have couleur 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired later with chiffre1b, this tile's
                                        ' bottom value.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

        End If


        ' Overlap check over the odd suffixes 1, 3 and 5. A disabled tile at exactly the same Top
        ' and Left blocks the placement. The name test is needed because triangle2_3 has suffix 3
        ' and is itself disabled after a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then

                                ' The tile is returned to triangle2_2's spot and made draggable
                                ' again.
                                triangle2_3.Enabled = True
                                triangle2_3.Top = triangle2_2.Top
                                triangle2_3.Left = triangle2_2.Left
                                triangle2_3.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next

            Next
        Next


        ' A successful right-of-neighbour placement opens a new calculseul form on every release
        ' that reaches here. Row 1 always holds the pair for the anchor side.
        If trg1 = 1 Then

            Dim calc As New calculseul
            calc.Show()

            ' operation picks the sign. For 1 (addition) the anchor's value comes first.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater goes first. For chiffre2d 7
                ' and chiffre1g 5 the row reads 7 - 5; for 3 and 5 it reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2 with about
                ' equal chance. Factor order is therefore random for multiplication.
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
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 is filled only if a second tile touched on the right. Its value is paired with
            ' this tile's chiffre1d.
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


            ' Row 3 is filled only if a tile touched below. It pairs chiffre4h with chiffre1b.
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

            ' Rows with no touching side show "/" and have their result box disabled.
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

            ' With only the anchor side touching there is nothing to total, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". Rows 2 and 3 get it only when their side touched.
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


        ' Second placement, tried only when the first found no anchor: this tile dropped just to
        ' the left of a placed tile. The anchor's g side must match.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The window is centred 30 px left of the anchor. An anchor at
                                ' Left 200 accepts drops with Left from 160 to 180 and snaps to
                                ' 170.
                                If triangle2_3.Top - ctrl.Top <= 10 And triangle2_3.Top - ctrl.Top >= -10 And triangle2_3.Left - (ctrl.Left - 30) <= 10 And triangle2_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle2_3.Top = ctrl.Top
                                        triangle2_3.Left = ctrl.Left - 30
                                        triangle2_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side placement. It is
                                        ' not read in this handler.
                                        gauche = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next


            ' With the tile left of its anchor, a further neighbour exactly 30 px to the left
            ' touches through its d side.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Equality again relies on the exact coordinates set by the
                                    ' snap.
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Bottom-side check, identical to the one in the first placement, including the 53 px
            ' offset.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If


            ' The same overlap check as in the first placement, run after this placement attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then

                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next
            Next


            ' The row layout mirrors the first placement, but pairs are swapped by side. Row 1
            ' pairs the anchor's g value with this tile's chiffre1d, and row 2 pairs a left
            ' neighbour's d value with chiffre1g.
            If trg2 = 1 Then

                Dim calc As New calculseul
                calc.Show()


                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first ordering keeps the subtraction row from going below zero for
                    ' single-digit values.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If


                ' Row 2 appears only when a tile touched on the far left.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                ' Row 3 uses chiffre4h, which only the bottom check of this placement sets to a
                ' new value.
                If trh2 = 1 Then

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

                ' Rows whose side did not touch are shown as "/" with their result box disabled,
                ' as in the first placement.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If


                ' Multiple labels are added under the same rules as the first placement.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third placement, tried only when neither side placement succeeded: this tile dropped
        ' just above a placed tile, whose h side must match.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The test compares this tile's Top plus 53 against the anchor's
                                ' Top. For an anchor at Top 200, Left 120, a drop at Top 150, Left
                                ' 125 gives 3 and 5, so the tile snaps to Top 147, Left 120.
                                If triangle2_3.Top - ctrl.Top + 53 <= 10 And triangle2_3.Top - ctrl.Top + 53 >= -10 And triangle2_3.Left - ctrl.Left <= 10 And triangle2_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' Snapping puts the tile exactly 53 px above the anchor,
                                        ' the same spacing the bottom-side checks use.
                                        triangle2_3.Top = ctrl.Top - 53
                                        triangle2_3.Left = ctrl.Left
                                        triangle2_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next
            Next


            ' Once above its anchor, a placed tile exactly 30 px to the left touches through its d
            ' side. Its value goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Same exact-coordinate test as the side checks of the other
                                    ' placements.
                                    If triangle2_3.Left - 30 = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' A tile exactly 30 px to the right is checked through its g side. A colour mismatch
            ' there also undoes the placement.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle2_3.Left + 30 = ctrl3.Left And triangle2_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' This branch sets the same trd3 flag as the left-side
                                            ' check. Row 2 of the form is filled from chiffre3d.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next

            End If


            ' Overlap check once more, so a snap onto a spot already taken by an odd-suffixed tile
            ' is undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then

                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next
            Next


            ' Row 1 pairs the anchor's h value, chiffre2h, with this tile's bottom value
            ' chiffre1b.
            If trg3 = 1 Then

                Dim calc As New calculseul
                calc.Show()


                ' Addition keeps the anchor's value first, as in the other placements.
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If


                ' Row 2 pairs chiffre3d with chiffre1g when a side neighbour was found.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If

                End If


                ' Row 3 is filled only when trh3 is 1. Otherwise the "/" block below disables it.
                If trh3 = 1 Then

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

                ' Empty rows are marked "/" and their result boxes disabled, the same as in the
                ' other two placements.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                ' The total is disabled only when both the second and third rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No anchor was found in range by any placement, so the tile goes back to triangle2_2's
        ' position. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_3.Top = triangle2_2.Top
            triangle2_3.Left = triangle2_2.Left
        End If

        ' Reached only by a successful placement, since every failure path above exits early. The
        ' placed-tile counter grows by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
