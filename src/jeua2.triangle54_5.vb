' Decides where the draggable tile triangle54_5 lands when a mouse button is released over it,
' then opens a calculseul form built from the numbers on the edges it touches. Three attachments
' are tried in a fixed order: beside a placed tile on its left, beside one on its right, then on
' top of one below. A later attempt runs only when the earlier ones matched nothing. Each attempt
' snaps within 10 pixels, checks neighbour colour codes through couleur_triangle and reads their
' numbers through chiffrage, using shared form-level fields, and sends the tile back to
' triangle54_2's position on a wrong code or an overlap.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every check below measures from the Top and Left the drag left the tile at. Apart from the
    ''' button 2 branch, the usual outcomes are the tile snapped next to a placed tile with Enabled
    ''' set to False, or the tile moved back onto triangle54_2's Top and Left.
    ''' </summary>
    Private Sub triangle54_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_5.MouseUpEvent
        ' Button 2 hides this tile and shows triangle54_6 on top in its place. The placement checks
        ' below do not run for triangle54_5.
        If e.button = 2 Then
            triangle54_5.Visible = False
            triangle54_6.Visible = True
            triangle54_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A button value other than 1 or 2 skips both branches
        ' and still runs the placement checks, leaving _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release so a previous drop cannot leak into this one.
        ' The trg flags record the main attachment for each of the three cases, the trd flags a
        ' second side neighbour and the trh flags a neighbour directly below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' At most one of these forms is created per release: calcul3 needs trg1, calcul4 needs
        ' trg1 = 0 and trg2, and calcul5 needs both of those at 0 and trg3.
        Dim calcul3 As calculseul
        Dim calcul4 As calculseul
        Dim calcul5 As calculseul

        ' Fixed numbers for this tile's own edges: g is paired with the number of a neighbour on
        ' its left, d with one on its right and b with one below it, as the form rows further down
        ' show.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 2
        ' Builds every name from triangle1_2 to triangle61_6 with an even suffix, 183 names in
        ' all, and compares each against every control in Panel1, so the cost grows with both
        ' counts.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The Top limit keeps only tiles
                        ' at least one tile height above socle1: with socle1.Top = 500 and a tile
                        ' height of 53, only tiles with Top below 447 qualify.
                        If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The d suffix asks
                            ' couleur_triangle about that tile's right edge, and couleur is then
                            ' tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tile counts as in range when it sits within 10 pixels, on both
                            ' axes, of the spot 30 pixels right of ctrl. For example, ctrl at Top
                            ' 200 and Left 100 with the tile at Top 205 and Left 138 gives
                            ' differences of 5 and 8, so the tile snaps to Top 200 and Left 130.
                            If (triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10) And (triangle54_5.Left - (ctrl.Left + 30) <= 10 And triangle54_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 3 and 4 are accepted on the neighbour's right edge.
                                ' Any other code sends the tile back and stops the handler before
                                ' the counter or any form is touched.
                                If couleur = 3 Or couleur = 4 Then  ' exemple= coul44d
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called after chiffre is set, and its chiffred
                                    ' result is read at once. chiffred is overwritten by the next
                                    ' call, so it is copied into chiffre2d for the first form row.
                                    chiffre2d = chiffred
                                    triangle54_5.Top = ctrl.Top
                                    triangle54_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test every scan here uses to recognise placed tiles. The
                                    ' loops do not stop on a match, so a later in-range tile would
                                    ' snap it again.
                                    triangle54_5.Enabled = False
                                    trg1 = 1
                                Else : triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The tile now sits on exact coordinates, so this check has no tolerance and no socle
        ' limit. It looks for a placed tile exactly 30 pixels to the right on the same row, whose
        ' left-edge code must be 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle54_5.Left + 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle54_5.Top = triangle54_2.Top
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
        ' Looks for a placed tile exactly 53 pixels lower in the same column. Any code from 1 to 4
        ' on its top edge is accepted, and its number goes to chiffre4h for the third form row.
        If trg1 = 1 Then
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
                                        trh1 = 1
                                    Else : triangle54_5.Top = triangle54_2.Top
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
        ' Scans the odd-suffixed tiles (1, 3, 5) for one already placed at exactly the tile's
        ' position and undoes the drop if one is found. The name test is needed because
        ' triangle54_5 has an odd suffix and, once snapped and disabled, would otherwise match
        ' itself.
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
        ' Show is non-modal, so the handler keeps filling the new form after it appears, and each
        ' successful drop opens a separate instance. Row 1 always exists here. Rows 2 and 3 depend
        ' on trd1 and trh1.
        If trg1 = 1 Then
            calcul3 = New calculseul
            calcul3.Show()
            ' Subtraction and division put the larger number first. For example, chiffre2d = 5 and
            ' chiffre1g = 3 give "5 - 3", while chiffre2d = 2 gives "3 - 2". An operation value
            ' outside 1 to 4 leaves the row's numbers and sign unset.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else : calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                ' Multiplication order is therefore a coin toss.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else : calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else : calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's number chiffre3g with this tile's
            ' chiffre1d, using the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else : calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else : calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else : calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the number below, chiffre4h, with this tile's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4h
                    calcul3.chiffre6.Text = chiffre1b
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else : calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else : calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                    Else : calcul3.chiffre5.Text = chiffre1b
                        calcul3.chiffre6.Text = chiffre4h
                    End If
                    calcul3.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour show "/" and their result box is disabled, so only
            ' rows that matched can take an answer. The total is disabled when row 1 is the only
            ' row.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2
            ' for row 1. m3/m4 and m5/m6 get it only when their rows matched.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Mirror of the first case: the tile may snap 30 pixels to the left of a placed tile. The
        ' neighbour's left-edge code must then be 1 or 4, and its number is read through the g
        ' suffix into chiffre2g.
        If trg1 = 0 Then
            'On passe à l'analyse vers la gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred on ctrl.Left - 30. With ctrl at
                                ' Left 200, a tile at Left 165 gives a difference of -5 and snaps
                                ' to Left 170.
                                If (triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10) And (triangle54_5.Left - (ctrl.Left - 30) <= 10 And triangle54_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_5.Top = ctrl.Top
                                        triangle54_5.Left = ctrl.Left - 30
                                        triangle54_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this successful left-side snap and
                                        ' is not cleared anywhere in this handler.
                                        gauche = 1
                                    Else : triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The tile now sits on the left of ctrl, so the next side neighbour is 30 pixels
            ' further left. That neighbour's right-edge code must be 3 or 4, and its number pairs
            ' with this tile's left number chiffre1g.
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
                                        If couleur = 3 Or couleur = 4 Then  ' exemple= coul44d
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle54_5.Top = triangle54_2.Top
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
            ' The same below-neighbour check as in the first case, writing the shared chiffre4h
            ' field and the trh2 flag.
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
                                        Else : triangle54_5.Top = triangle54_2.Top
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
            ' The same overlap undo as after the first case, re-run because the tile may have
            ' moved in this branch.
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
            ' Row 1 pairs the right-hand neighbour's left number chiffre2g with this tile's right
            ' number chiffre1d. Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h
            ' with chiffre1b.
            If trg2 = 1 Then
                calcul4 = New calculseul
                calcul4.Show()
                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2g
                    calcul4.chiffre2.Text = chiffre1d
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else : calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else : calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else : calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else : calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else : calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else : calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else : calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else : calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else : calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If
                        calcul4.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Last case, reached only when neither side attachment matched: the tile may sit directly
        ' on top of a placed tile. The neighbour's top-edge code may be any value from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the window on ctrl.Top - 53. For example,
                                ' ctrl.Top = 300 with the tile at Top 245 gives 245 - 300 + 53 =
                                ' -2, so the tile snaps to Top 247 and to ctrl's Left.
                                If (triangle54_5.Top - ctrl.Top + 53 <= 10 And triangle54_5.Top - ctrl.Top + 53 >= -10) And (triangle54_5.Left - ctrl.Left <= 10 And triangle54_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle54_5.Top = ctrl.Top - 53
                                        triangle54_5.Left = ctrl.Left
                                        triangle54_5.Enabled = False
                                        trg3 = 1
                                    Else : triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile on top of ctrl, a side neighbour 30 pixels to the left must show code
            ' 3 or 4 on its right edge, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then  ' exemple= coul44d
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle54_5.Top = triangle54_2.Top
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
            ' A side neighbour 30 pixels to the right must show code 1 or 4 on its left edge. On a
            ' match, chiffre3g is set along with the same trd3 flag used by the left-hand check.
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
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle54_5.Top = triangle54_2.Top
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
            ' The overlap undo again, run after the vertical snap.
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
            ' Row 1 pairs the lower tile's top number chiffre2h with this tile's bottom number
            ' chiffre1b.
            If trg3 = 1 Then
                calcul5 = New calculseul
                calcul5.Show()
                If operation = 1 Then
                    calcul5.chiffre1.Text = chiffre2h
                    calcul5.chiffre2.Text = chiffre1b
                    calcul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else : calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else : calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul5.chiffre1.Text = chiffre2h
                        calcul5.chiffre2.Text = chiffre1b
                    Else : calcul5.chiffre1.Text = chiffre1b
                        calcul5.chiffre2.Text = chiffre2h
                    End If
                    calcul5.signe1.Text = ":"
                End If
                ' Row 2 uses chiffre3d and chiffre1g, the values from the left-hand side check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                        calcul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else : calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else : calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else : calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                        calcul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else : calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else : calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else : calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h
                        End If
                        calcul5.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul5.chiffre3.Text = "/"
                    calcul5.chiffre4.Text = "/"
                    calcul5.resultat2.Text = "/"
                    calcul5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul5.chiffre5.Text = "/"
                    calcul5.chiffre6.Text = "/"
                    calcul5.resultat3.Text = "/"
                    calcul5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul5.total.Text = "/"
                    calcul5.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul5.m1.Text = nombrechiffre & " x"
                    calcul5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul5.m3.Text = nombrechiffre & " x"
                        calcul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul5.m5.Text = nombrechiffre & " x"
                        calcul5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter goes up once per accepted drop, whichever of the three cases matched, and
        ' compteur displays the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Reached when no case matched, including when no placed tile was within range. The tile
        ' returns to triangle54_2's position still enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_5.Top = triangle54_2.Top
            triangle54_5.Left = triangle54_2.Left
        End If
    End Sub
End Class
