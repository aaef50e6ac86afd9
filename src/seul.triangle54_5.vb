' Handles the release of the draggable tile triangle54_5 on the seul form. It tries to lock the
' tile against a tile already placed, checks that the numbered edges now touching match, and opens
' a calculseul window with arithmetic exercises built from those edge numbers. Placement is tried
' in a fixed order: the tile to the right of an anchor, then to its left, then above it, and each
' later mode runs only when the earlier ones set no trg flag. Every candidate is found by building
' a name of the form triangleN_M and scanning Panel1.Controls for it, then calling
' couleur_triangle and chiffrage with a coulN_M key plus a side letter and reading couleur and
' chiffred, chiffreg or chiffreh afterwards. An edge mismatch, an overlap or a drop near no anchor
' sends the tile back to triangle54_2's position, and only a lock that passes every check opens
' the window and increments compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the tile. Any button other than the right one goes through
    ''' the placement modes below, and the outcome is left in the tile's position and Enabled state,
    ''' the trg, trd and trh flags, the chiffre fields and, on success, a new calculseul window.
    ''' </summary>
    Private Sub triangle54_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_5.MouseUpEvent

        ' Right button (2): triangle54_6 is shown and brought in front in place of this tile. The
        ' placement code below does not run.
        If e.button = 2 Then
            triangle54_5.Visible = False
            triangle54_6.Visible = True
            triangle54_6.BringToFront()
            Exit Sub

        End If
        ' _mouseDown is cleared only for button 1; a release with any button value other than 1 or
        ' 2 still reaches the placement code and leaves _mouseDown unchanged.
        If e.button = 1 Then


            _mouseDown = False


        End If
        ' All nine flags are reset on every release so nothing from an earlier drop carries over.
        ' trg1, trg2 and trg3 record which anchoring mode locked the tile, and the matching trd
        ' and trh flags record whether a side neighbour and a neighbour below were also matched.
        trg1 = 0

        trd1 = 0
        trh1 = 0
        trg2 = 0

        trd2 = 0
        trh2 = 0
        trg3 = 0

        trd3 = 0
        trh3 = 0


        ' These are this tile's own edge numbers: 3 on the left edge (g), 9 on the right edge (d)
        ' and 2 on the bottom edge (b). Each one is later paired with the facing edge of a
        ' neighbour, for example chiffre1g with the d number of a tile on the left.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 2


        ' Mode 1 looks for an anchor on the tile's left. Only even suffixes are built (triangle1_2
        ' up to triangle61_6), and each name is looked up with a full pass over Panel1.Controls,
        ' so this scan makes 183 passes; a name with no matching control simply finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors, since this handler itself marks a
                        ' locked tile by disabling it. The anchor must also sit above socle1's top
                        ' minus one tile height, so tiles down at the base are not used as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The trailing d selects the candidate's
                            ' right edge, which is the edge that faces this tile in this mode.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is refreshed for every disabled candidate before the
                            ' distance test, so its value comes from the candidate currently being
                            ' examined.
                            couleur_triangle()

                            ' This is the snap window. A drop counts as touching when the tile's
                            ' top is within 10 px of the candidate's top and its left is within 10
                            ' px of the candidate's left plus 30. For example, a candidate at Left
                            ' 200, Top 100 and a drop at Left 237, Top 95 give 7 and -5, both
                            ' inside ±10, so the tile snaps to 230, 100.
                            If triangle54_5.Top - ctrl.Top <= 10 And _
                                triangle54_5.Top - ctrl.Top >= -10 And _
                                triangle54_5.Left - (ctrl.Left + 30) <= 10 And _
                                triangle54_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' A contact on this edge is accepted only for couleur 3 or 4. Any
                                ' other value sends the tile back to triangle54_2 and leaves the
                                ' handler at once, with no window and no count.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets matters because the neighbour and
                                    ' overlap scans that follow compare positions with = and allow
                                    ' no tolerance.
                                    triangle54_5.Top = ctrl.Top
                                    triangle54_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the scans require of anchors and neighbours.
                                    triangle54_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second check of mode 1: a placed tile exactly one step to the right must show couleur 1
        ' or 4 on its left (g) edge, and its number becomes chiffre3g. If there is no tile there,
        ' the drop is still valid and trd1 stays 0.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, the neighbour scans apply no socle1 height
                            ' filter.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses exact equality rather than the ±10 window. The tile
                                ' has already been snapped, so a neighbour counts only when it
                                ' sits exactly 30 px further right on the same row.
                                If triangle54_5.Left + 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap. The tile returns to
                                        ' triangle54_2's position and is enabled again so it can
                                        ' be dragged once more.
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            
        End If
       
        ' Third check of mode 1: a placed tile directly below is read on its h edge. Any couleur
        ' from 1 to 4 is accepted, and its number goes to chiffre4h to be paired with this tile's
        ' bottom value.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows, the same offset mode 3
                                ' uses when it snaps the tile above an anchor.
                                If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
           
        End If

        ' Overlap check. It runs whether or not mode 1 locked the tile and scans the odd suffixes
        ' _1, _3 and _5; triangle54_5 itself is excluded by name. A disabled tile at exactly the
        ' same position means the spot is taken, so the tile goes back to triangle54_2 and is
        ' enabled again.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                triangle54_5.Enabled = True
                                triangle54_5.Top = triangle54_2.Top
                                triangle54_5.Left = triangle54_2.Left
                                triangle54_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next



        ' Reached only when mode 1 locked the tile and no neighbour check or overlap check has
        ' left the handler.
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful drop. Timer2 is started and
            ' valide is set to "1" right after the window is shown.
            Dim f As New calculseul


            f.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 always pairs the anchor's right-edge number chiffre2d with this tile's left
            ' value chiffre1g, and operation selects the sign. For addition the order is fixed.
            If operation = 1 Then
                f.chiffre1.Text = chiffre2d
                f.chiffre2.Text = chiffre1g
                f.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first. For example,
                ' chiffre2d 5 with chiffre1g 3 shows 5 - 3, while chiffre2d 2 shows 3 - 2. Equal
                ' values take the Else branch, which shows the same number in both places.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal chance, and the order of the two factors is a coin toss.
                ' Randomize reseeds the generator just before each toss.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = ":"
            End If


            ' Row 2 is written only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this tile's right value chiffre1d, using the same ordering
            ' rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    f.chiffre3.Text = chiffre3g
                    f.chiffre4.Text = chiffre1d
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = ":"
                End If


            End If
            ' Row 3 pairs the h number of the tile below with this tile's bottom value chiffre1b,
            ' using the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    f.chiffre5.Text = chiffre4h
                    f.chiffre6.Text = chiffre1b
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is filled with / and its result box is disabled, so only
            ' rows that exist can be answered.
            If trd1 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            ' With only row 1 filled there is nothing to add up, so the total box is disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a label made of
            ' nombrechiffre followed by " x"; labels of unfilled rows are left as they are.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 found no anchor. Here the anchor lies to the tile's
        ' right, so the anchor's g edge is read and the tile snaps to the anchor's left minus 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 px window is used, now centred on the candidate's
                                ' left minus 30. For example, a candidate at Left 200 and a tile
                                ' at Left 165 give 165 - 170 = -5, which is inside the window.
                                If triangle54_5.Top - ctrl.Top <= 10 And _
                             triangle54_5.Top - ctrl.Top >= -10 And _
                             triangle54_5.Left - (ctrl.Left - 30) <= 10 And _
                             triangle54_5.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The g edge accepts couleur 1 and 4, the counterpart of 3 and
                                    ' 4 accepted on the d edge in mode 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_5.Top = ctrl.Top
                                        triangle54_5.Left = ctrl.Left - 30
                                        triangle54_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode, and this handler
                                        ' does not clear it.
                                        gauche = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 2 the side neighbour sits exactly 30 px further left. Its d edge must show 3
            ' or 4, and its number is kept in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                
            End If
          
            ' This below-neighbour check works as in mode 1: it reuses chiffre4h and sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
               
            End If

            ' Same overlap check as after mode 1. It also runs when mode 2 found no anchor, in
            ' which case the tile has not moved.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' The window is built as in mode 1 with the sides swapped: row 1 pairs chiffre2g with
            ' the tile's right value chiffre1d, and row 2 pairs chiffre3d with the left value
            ' chiffre1g.
            If trg2 = 1 Then
                Dim f As New calculseul
                f.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    f.chiffre1.Text = chiffre2g
                    f.chiffre2.Text = chiffre1d
                    f.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                        f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                        f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = ":"
                    End If
                End If


                ' The / fillers and disabled boxes follow the same rules as in mode 1, keyed on
                ' trd2 and trh2.
                If trd2 = 0 Then
                    f.chiffre3.Text = "/"
                    f.chiffre4.Text = "/"
                    f.resultat2.Text = "/"
                    f.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f.chiffre5.Text = "/"
                    f.chiffre6.Text = "/"
                    f.resultat3.Text = "/"
                    f.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f.total.Text = "/"
                    f.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x"
                    f.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f.m3.Text = nombrechiffre & " x"
                        f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f.m5.Text = nombrechiffre & " x"
                        f.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 is the last resort, tried only when neither side mode locked the tile. The anchor
        ' lies below the tile, its h edge is read, and any couleur from 1 to 4 is accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Adding 53 measures the distance to the spot one row above the
                                ' candidate. For example, a candidate at Top 300 and a tile at Top
                                ' 250 give 250 - 300 + 53 = 3, which is inside ±10, so the tile
                                ' snaps to Top 247 at the candidate's Left.
                                If triangle54_5.Top - ctrl.Top + 53 <= 10 And _
                                triangle54_5.Top - ctrl.Top + 53 >= -10 And _
                                triangle54_5.Left - ctrl.Left <= 10 And _
                                triangle54_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is set exactly 53 px above the anchor, the inverse
                                        ' of the +53 test used elsewhere to find a tile below.
                                        triangle54_5.Top = ctrl.Top - 53
                                        triangle54_5.Left = ctrl.Left
                                        triangle54_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 3 side neighbours are checked on both sides, first on the left (d edge,
            ' stored in chiffre3d) and then on the right (g edge, stored in chiffre3g); a match on
            ' either side sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The tile has already been snapped above the anchor, so Left
                                    ' - 30 finds a placed tile one step to the left on the tile's
                                    ' own row.
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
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

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle54_5.Left + 30 = ctrl3.Left And triangle54_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
               
            End If
            
      

            ' The overlap check runs again, this time against the position snapped above the
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the anchor's h number chiffre2h with this tile's bottom value chiffre1b,
            ' under the same ordering and coin-toss rules as the other modes.
            If trg3 = 1 Then
                Dim f As New calculseul
                f.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    f.chiffre1.Text = chiffre2h
                    f.chiffre2.Text = chiffre1b
                    f.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with the tile's left value chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                        f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                        f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = ":"
                    End If
                End If


                ' Rows whose flag is 0 get the same / fillers and disabled boxes as in the other
                ' modes.
                If trd3 = 0 Then
                    f.chiffre3.Text = "/"
                    f.chiffre4.Text = "/"
                    f.resultat2.Text = "/"
                    f.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f.chiffre5.Text = "/"
                    f.chiffre6.Text = "/"
                    f.resultat3.Text = "/"
                    f.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f.total.Text = "/"
                    f.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x"
                    f.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f.m3.Text = nombrechiffre & " x"
                        f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f.m5.Text = nombrechiffre & " x"
                        f.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' A locked tile is counted once, whichever mode locked it. Drops that left through Exit
        ' Sub never reach this point, so rejected or overlapping drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was within reach in any mode, so the tile goes back to triangle54_2's
        ' position. Enabled is not touched here because a mode disables the tile only when it also
        ' sets its trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_5.Top = triangle54_2.Top
            triangle54_5.Left = triangle54_2.Left
        End If
    End Sub
End Class
