' Handles the mouse release over triangle32_5, a piece that can be dropped next to triangle pieces
' already placed on Panel1; each joined edge becomes an operand pair on a calculseul form. A right
' click swaps the piece for triangle32_6. Any other release tries three placements in turn (to the
' right of, to the left of, or above a placed even-numbered piece) and stops at the first that
' snaps. Each placement checks an edge colour through couleur_triangle, reads an edge number
' through chiffrage, then looks for more neighbours and for overlap with placed odd-numbered
' pieces. A successful placement fills a new calculseul form and raises the placed-piece counter,
' while a colour mismatch, an overlap or no match sends the piece back to triangle32_2's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Releasing the right button hides this piece and brings triangle32_6 to the front. The
    ''' snapping logic below does not run for triangle32_5.
    ''' </summary>
    Private Sub triangle32_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_5.MouseUpEvent
        ' Button value 2 is the right button in this control's event. The piece is hidden and
        ' triangle32_6 is shown and raised instead, and the handler stops before any placement
        ' work. No position is copied between the two pieces here.
        If e.button = 2 Then
            triangle32_5.Visible = False
            triangle32_6.Visible = True
            triangle32_6.BringToFront()
            Exit Sub
        End If
        ' Any button other than 2 goes on to the placement steps below, but only button 1 clears
        ' the shared _mouseDown flag.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record what each attempt found. trg1, trg2 and trg3 say whether attempt
        ' one (right of an anchor), two (left) or three (above) snapped the piece, and the
        ' matching trd and trh say whether a second and a third neighbour were found. They are
        ' class fields, so they must be cleared here, or values from the previous drop would reach
        ' the form and the counter below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The values paired with each neighbour's number on the form (chiffre1g, chiffre1d,
        ' chiffre1b) are set to 1 here and are not reassigned anywhere in this handler.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1
        ' Attempt one looks for a placed anchor that this piece sits just to the right of. Only
        ' names with an even second index are built (triangleN_2, _4 and _6 for N from 1 to 61,
        ' which makes 183 names), and for each name the whole Panel1.Controls collection is walked
        ' to find it. The loop does not stop at a match, so if several anchors qualify, the last
        ' one found decides the snapped position and chiffre2d.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece that has already been placed. The Top test keeps
                        ' only anchors whose top edge lies more than one piece height above
                        ' socle1's top. The neighbour scans further down do not apply this test.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives couleur1 = coul12_4d. The trailing letter picks
                            ' the edge: d here, g or h in the other scans.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call is relied on to
                            ' set couleur for the name held in couleur1. It runs for every
                            ' disabled candidate, even those too far away to snap.
                            couleur_triangle()
                            ' The snap window is plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor on the same row. Example: an anchor at Top 100,
                            ' Left 200 gives the target 100, 230. A drop at Top 106, Left 222
                            ' differs by 6 and -8, so it snaps.
                            If triangle32_5.Top - ctrl.Top <= 10 And triangle32_5.Top - ctrl.Top >= -10 And triangle32_5.Left - (ctrl.Left + 30) <= 10 And triangle32_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the d edge, the accepted colour codes are 3 and 4. Code 4 is
                                ' accepted on every edge this handler checks.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre, and the number is
                                    ' then taken from chiffred and kept as chiffre2d for the
                                    ' form's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is set to the exact target because the neighbour
                                    ' and overlap scans that follow compare coordinates with plain
                                    ' equality.
                                    triangle32_5.Top = ctrl.Top
                                    triangle32_5.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, like its anchor. The
                                    ' failure paths further down set Enabled back to True so the
                                    ' piece can be moved again.
                                    triangle32_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece inside the window but with the wrong edge colour
                                    ' goes back to triangle32_2's position and the handler ends,
                                    ' so neither the form nor the counter is updated.
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This finds the second neighbour for attempt one: a placed even piece exactly 30 pixels
        ' further right on the same row. Exact equality is used here, not the 10-pixel window, so
        ' only a piece sitting precisely at that offset counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's g edge colour is checked, and codes 1 and 4 are
                                ' accepted. A match stores its number as chiffre3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle32_5.Left + 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        ' The failure path re-enables the piece because it was
                                        ' disabled when it snapped earlier in this attempt. The
                                        ' stored anchor number is never shown, since the form is
                                        ' skipped.
                                        triangle32_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This finds the third neighbour for attempt one: a placed even piece exactly 53 pixels
        ' lower with the same Left, checked on its h edge with codes 2 and 4. Example: with this
        ' piece at Top 100, Left 230, the scan looks for a piece at Top 153, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the overlap guard. If a placed odd-numbered piece (second index 1, 3 or 5) sits
        ' at exactly this piece's Top and Left, the drop is undone. The guard runs whether or not
        ' attempt one snapped, and a blocked drop exits before the form and the counter even if
        ' neighbour flags were already set.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since it is
                            ' disabled after snapping and its own name is among those built by
                            ' this loop.
                            If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                triangle32_5.Enabled = True
                                triangle32_5.Top = triangle32_2.Top
                                triangle32_5.Left = triangle32_2.Left
                                triangle32_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each successful drop of attempt one, and
        ' its fields are filled after Show.
        If trg1 = 1 Then
            Dim resu2 = New calculseul
            resu2.Show()

            ' operation picks the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Each branch writes the pair into chiffre1 and chiffre2 and the sign into
            ' signe1. Any other value leaves those fields as calculseul set them.
            If operation = 1 Then
                resu2.chiffre1.Text = chiffre2d
                resu2.chiffre2.Text = chiffre1g

                resu2.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger operand, as judged by >, goes first, so chiffre2d 3
                ' and chiffre1g 1 read 3 - 1. Equal values take the Else branch, which gives the
                ' same text either way.
                If chiffre2d > chiffre1g Then
                    resu2.chiffre1.Text = chiffre2d
                    resu2.chiffre2.Text = chiffre1g
                Else
                    resu2.chiffre1.Text = chiffre1g
                    resu2.chiffre2.Text = chiffre2d
                End If

                resu2.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(Rnd() * 2 + 1) yields only 1 or 2
                ' because Rnd is at least 0 and below 1. For example, Rnd 0.7 gives 1.4 + 1 = 2.4,
                ' which truncates to 2 and swaps the factor order.
                Randomize()
                mul = Int((Rnd() * 2) + 1)

                If mul = 1 Then
                    resu2.chiffre1.Text = chiffre2d
                    resu2.chiffre2.Text = chiffre1g
                Else
                    resu2.chiffre1.Text = chiffre1g
                    resu2.chiffre2.Text = chiffre2d
                End If

                resu2.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    resu2.chiffre1.Text = chiffre2d
                    resu2.chiffre2.Text = chiffre1g
                Else
                    resu2.chiffre1.Text = chiffre1g
                    resu2.chiffre2.Text = chiffre2d
                End If

                resu2.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same per-operation ordering.
            If trd1 = 1 Then
                If operation = 1 Then
                    resu2.chiffre3.Text = chiffre3g
                    resu2.chiffre4.Text = chiffre1d

                    resu2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resu2.chiffre3.Text = chiffre3g
                        resu2.chiffre4.Text = chiffre1d
                    Else
                        resu2.chiffre3.Text = chiffre1d
                        resu2.chiffre4.Text = chiffre3g
                    End If
                    resu2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        resu2.chiffre3.Text = chiffre3g
                        resu2.chiffre4.Text = chiffre1d
                    Else
                        resu2.chiffre3.Text = chiffre1d
                        resu2.chiffre4.Text = chiffre3g
                    End If
                    resu2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resu2.chiffre3.Text = chiffre3g
                        resu2.chiffre4.Text = chiffre1d
                    Else
                        resu2.chiffre3.Text = chiffre1d
                        resu2.chiffre4.Text = chiffre3g
                    End If
                    resu2.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the neighbour below was found. It pairs chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    resu2.chiffre5.Text = chiffre4h
                    resu2.chiffre6.Text = chiffre1b

                    resu2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resu2.chiffre5.Text = chiffre4h
                        resu2.chiffre6.Text = chiffre1b
                    Else
                        resu2.chiffre5.Text = chiffre1b
                        resu2.chiffre6.Text = chiffre4h
                    End If
                    resu2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        resu2.chiffre5.Text = chiffre4h
                        resu2.chiffre6.Text = chiffre1b
                    Else
                        resu2.chiffre5.Text = chiffre1b
                        resu2.chiffre6.Text = chiffre4h
                    End If
                    resu2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resu2.chiffre5.Text = chiffre4h
                        resu2.chiffre6.Text = chiffre1b
                    Else
                        resu2.chiffre5.Text = chiffre1b
                        resu2.chiffre6.Text = chiffre4h
                    End If
                    resu2.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour are marked with a slash, and their result box is disabled
            ' so it cannot be filled in.
            If trd1 = 0 Then
                resu2.chiffre3.Text = "/"
                resu2.chiffre4.Text = "/"
                resu2.resultat2.Text = "/"
                resu2.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                resu2.chiffre5.Text = "/"
                resu2.chiffre6.Text = "/"
                resu2.resultat3.Text = "/"
                resu2.resultat3.Enabled = False
            End If

            ' When only the first row is in use, the total box is also marked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                resu2.total.Text = "/"
                resu2.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the m labels of the rows in use get nombrechiffre
            ' followed by " x". The m labels of unused rows are left untouched.
            If chiffremultiple = 1 Then
                resu2.m1.Text = nombrechiffre & " x"
                resu2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resu2.m3.Text = nombrechiffre & " x"
                    resu2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resu2.m5.Text = nombrechiffre & " x"
                    resu2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt two runs only if attempt one did not snap. It is the mirror case, with the piece
        ' 30 pixels to the left of an even anchor, checked on the anchor's g edge with codes 1 and
        ' 4, and using the same filter against socle1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 gives the target 100,
                                ' 170. A drop at Top 95, Left 178 differs by -5 and 8, so it snaps
                                ' to 100, 170.
                                If triangle32_5.Top - ctrl.Top <= 10 And triangle32_5.Top - ctrl.Top >= -10 And triangle32_5.Left - (ctrl.Left - 30) <= 10 And triangle32_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_5.Top = ctrl.Top
                                        triangle32_5.Left = ctrl.Left - 30
                                        triangle32_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This finds the second neighbour for attempt two: an even piece exactly 30 pixels
            ' further left on the same row. It is read on its d edge with codes 3 and 4 and gives
            ' chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour uses the same below-by-53 check as attempt one and writes
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_5.Top + 53 = ctrl3.Top And triangle32_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same odd-piece overlap guard as after attempt one, and it runs here even
            ' when attempt two did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for attempt two pairs chiffre2g with chiffre1d on the first row, chiffre3d
            ' with chiffre1g on the second, and chiffre4h with chiffre1b on the third, under the
            ' same per-operation rules.
            If trg2 = 1 Then
                Dim R As New calculseul
                R.Show()

                If operation = 1 Then
                    R.chiffre1.Text = chiffre2g
                    R.chiffre2.Text = chiffre1d

                    R.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g 2 and chiffre1d 1 with operation 2 give 2 - 1. With 1 and
                    ' 1, the Else branch writes 1 - 1.
                    If chiffre2g > chiffre1d Then
                        R.chiffre1.Text = chiffre2g
                        R.chiffre2.Text = chiffre1d
                    Else
                        R.chiffre1.Text = chiffre1d
                        R.chiffre2.Text = chiffre2g
                    End If

                    R.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)

                    If mul = 1 Then
                        R.chiffre1.Text = chiffre2g
                        R.chiffre2.Text = chiffre1d
                    Else
                        R.chiffre1.Text = chiffre1d
                        R.chiffre2.Text = chiffre2g
                    End If

                    R.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        R.chiffre1.Text = chiffre2g
                        R.chiffre2.Text = chiffre1d
                    Else
                        R.chiffre1.Text = chiffre1d
                        R.chiffre2.Text = chiffre2g
                    End If

                    R.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        R.chiffre3.Text = chiffre3d
                        R.chiffre4.Text = chiffre1g

                        R.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        R.chiffre5.Text = chiffre4h
                        R.chiffre6.Text = chiffre1b

                        R.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = ":"

                    End If
                End If

                ' As in attempt one, each missing neighbour row is slashed out and its result box
                ' disabled. The total is slashed out only when both rows are missing.
                If trd2 = 0 Then
                    R.chiffre3.Text = "/"
                    R.chiffre4.Text = "/"
                    R.resultat2.Text = "/"
                    R.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    R.chiffre5.Text = "/"
                    R.chiffre6.Text = "/"
                    R.resultat3.Text = "/"
                    R.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    R.total.Text = "/"
                    R.total.Enabled = False
                End If

                ' Multiplier labels are written only for the rows in use, as in attempt one.
                If chiffremultiple = 1 Then
                    R.m1.Text = nombrechiffre & " x"
                    R.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        R.m3.Text = nombrechiffre & " x"
                        R.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        R.m5.Text = nombrechiffre & " x"
                        R.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt three runs only when neither side placement snapped. The piece sits directly
        ' above an even anchor: its Top is 53 pixels less than the anchor's, its Left is the same,
        ' and the anchor's h edge is checked with codes 2 and 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is plus or minus 10 pixels around Top = anchor Top -
                                ' 53 and Left = anchor Left. Example: an anchor at Top 200, Left
                                ' 150 gives the target 147, 150. A drop at Top 152, Left 145 gives
                                ' 152 - 200 + 53 = 5 and -5, so it snaps to 147, 150.
                                If triangle32_5.Top - ctrl.Top + 53 <= 10 And triangle32_5.Top - ctrl.Top + 53 >= -10 And triangle32_5.Left - ctrl.Left <= 10 And triangle32_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle32_5.Top = ctrl.Top - 53
                                        triangle32_5.Left = ctrl.Left
                                        triangle32_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This finds the second neighbour for attempt three: an even piece exactly 30 pixels
            ' to the left on the same row. It is read on its d edge with codes 3 and 4 and writes
            ' chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_5.Left - 30 = ctrl2.Left And triangle32_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A further scan looks exactly 30 pixels to the right on the same row and checks the g
            ' edge with codes 1 and 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_5.Left + 30 = ctrl3.Left And triangle32_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap guard against placed odd pieces, as in the other attempts, and
            ' it also runs when attempt three did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_5.Top = ctrl4.Top And triangle32_5.Left = ctrl4.Left And ctrl4.Name <> "triangle32_5" Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for attempt three pairs chiffre2h with chiffre1b on the first row and
            ' chiffre3d with chiffre1g on the second, using the same operation rules.
            If trg3 = 1 Then
                Dim R As New calculseul
                R.Show()

                If operation = 1 Then
                    R.chiffre1.Text = chiffre2h
                    R.chiffre2.Text = chiffre1b

                    R.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        R.chiffre1.Text = chiffre2h
                        R.chiffre2.Text = chiffre1b
                    Else
                        R.chiffre1.Text = chiffre1b
                        R.chiffre2.Text = chiffre2h
                    End If

                    R.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)

                    If mul = 1 Then
                        R.chiffre1.Text = chiffre2h
                        R.chiffre2.Text = chiffre1b
                    Else
                        R.chiffre1.Text = chiffre1b
                        R.chiffre2.Text = chiffre2h
                    End If

                    R.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        R.chiffre1.Text = chiffre2h
                        R.chiffre2.Text = chiffre1b
                    Else
                        R.chiffre1.Text = chiffre1b
                        R.chiffre2.Text = chiffre2h
                    End If

                    R.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        R.chiffre3.Text = chiffre3d
                        R.chiffre4.Text = chiffre1g

                        R.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            R.chiffre3.Text = chiffre3d
                            R.chiffre4.Text = chiffre1g
                        Else
                            R.chiffre3.Text = chiffre1g
                            R.chiffre4.Text = chiffre3d
                        End If

                        R.signe2.Text = ":"

                    End If
                End If
                ' The third row pairs chiffre4h with chiffre1b and is written only when trh3 is 1.
                ' Otherwise the block below marks it with slashes.
                If trh3 = 1 Then
                    If operation = 1 Then
                        R.chiffre5.Text = chiffre4h
                        R.chiffre6.Text = chiffre1b

                        R.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            R.chiffre5.Text = chiffre4h
                            R.chiffre6.Text = chiffre1b
                        Else
                            R.chiffre5.Text = chiffre1b
                            R.chiffre6.Text = chiffre4h
                        End If

                        R.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are slashed out and their result boxes disabled. The total is
                ' slashed out only when both extra rows are unused.
                If trd3 = 0 Then
                    R.chiffre3.Text = "/"
                    R.chiffre4.Text = "/"
                    R.resultat2.Text = "/"
                    R.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    R.chiffre5.Text = "/"
                    R.chiffre6.Text = "/"
                    R.resultat3.Text = "/"
                    R.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    R.total.Text = "/"
                    R.total.Enabled = False
                End If


                ' Multiplier labels for attempt three follow the same rule as the other attempts.
                If chiffremultiple = 1 Then
                    R.m1.Text = nombrechiffre & " x"
                    R.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        R.m3.Text = nombrechiffre & " x"
                        R.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        R.m5.Text = nombrechiffre & " x"
                        R.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts successful placements and is shown in compteur. Drops that ended
        ' early through Exit Sub never reach this point, so only snaps that passed the colour and
        ' overlap checks are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' If no attempt snapped, the piece goes back to triangle32_2's position, the same spot
        ' every failure path uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_5.Top = triangle32_2.Top
            triangle32_5.Left = triangle32_2.Left
        End If
    End Sub
End Class
