' Handles the mouse release on the triangle12_1 tile in a panel of numbered triangle tiles: a
' right click swaps it for triangle12_2, and a drop tries to snap it next to a tile already
' placed. Three placements are tried in order: to the right of a placed tile, to the left of one,
' then above one. Each placement is accepted only when couleur_triangle reports a matching couleur
' code for the touching edge, and it then looks for further placed neighbours on the other sides.
' Edge values come back from chiffrage through the shared fields chiffred, chiffreg and chiffreh.
' They are paired with the tile's own fixed values 1, 3 and 9 to fill a new calculseul form with
' up to three operations, chosen by operation. A rejected colour, or an odd-suffixed placed tile
' at the same spot, sends triangle12_1 back to triangle12_2's position and ends the handler. A
' successful drop raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every Exit Sub below ends the handler before any calculseul form is opened and before
    ''' compteurtriangle changes, so a rejected drop leaves no trace except the tile's new position
    ''' and Enabled state.
    ''' </summary>
    Private Sub triangle12_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_1.MouseUpEvent
        ' Button 2 is the right button. triangle12_2 is shown in place of this tile, and the rest of
        ' the handler does not run.
        If e.button = 2 Then
            triangle12_1.Visible = False
            triangle12_2.Visible = True
            triangle12_2.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any button value other than 1 and 2 still
        ' runs all the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1 to trg3 record which of the three placements snapped, and trd and trh record
        ' whether a side or lower neighbour was found for it. All are zeroed at each release so
        ' the branches below see only this drop's results.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values for triangle12_1's three edges. chiffre1g is paired with a tile on its
        ' left, chiffre1d with a tile on its right, and chiffre1b with a tile below it, against
        ' the value chiffrage gives for that neighbour's touching edge.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9


        ' First placement: finds a placed tile that triangle12_1 was dropped just to the right of.
        ' Only names ending in _2, _4 or _6 are tried, 61 x 3 = 183 names, and each name is
        ' matched by walking every control in Panel1.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' Builds a name such as triangle5_4. Mid(triangle, 9, 12) then skips the 8-letter
                ' prefix, giving 5_4, so couleur1 becomes coul5_4d.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A tile is used as an anchor only when it is disabled, the state this
                        ' handler gives a tile once it snaps. Its Top must also lie above
                        ' socle1.Top minus one triangle1_1 height; lower tiles are ignored by this
                        ' scan but not by the neighbour scans further down.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The answer is read back from couleur below, so couleur1 must be set
                            ' before this call. The call runs for every disabled anchor, before
                            ' its distance is checked.
                            couleur_triangle()

                            ' Accepts a drop within 10 px either way of the slot 30 px right of
                            ' the anchor. Example: an anchor at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5. Both are
                            ' inside the window, so the tile snaps to Left 230, Top 100.
                            If triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10 And triangle12_1.Left - (ctrl.Left + 30) <= 10 And triangle12_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only couleur codes 1 and 4 accept a neighbour on this edge. Any
                                ' other code rejects the drop at once, even if another anchor
                                ' later in the scan would have fitted.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set to the same coul name first, because
                                    ' chiffrage's answer for this edge is read back from chiffred.
                                    ' chiffre2d keeps it for the first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' checks below compare positions with = and no tolerance.
                                    triangle12_1.Top = ctrl.Top
                                    triangle12_1.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed. The reject paths of the
                                    ' neighbour checks set Enabled back to True when they move it
                                    ' away.
                                    triangle12_1.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Wrong colour: the tile goes back to triangle12_2's position,
                                    ' and nothing else runs, so no form opens and the counter is
                                    ' unchanged.
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' With the tile snapped, looks for a placed tile exactly one slot to its right, read
        ' through its g edge. Unlike the first scan, there is no height limit against socle1 here.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact match only. After a snap to Left 230, Top 100, a neighbour
                                ' must sit at Left 260, Top 100.
                                If triangle12_1.Left + 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept this edge. Any other code pulls the
                                    ' already snapped tile back and re-enables it, undoing the
                                    ' first placement.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second row of the form, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' Looks for a placed tile directly below: same Left, Top exactly 53 px greater, read
        ' through its h edge.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: a tile snapped at Top 100, Left 230 needs a neighbour
                                ' at Top 153, Left 230.
                                If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 accept. chiffre4h becomes the third row,
                                    ' paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Occupancy check, run whatever the scans above found. A disabled tile with suffix _1, _3
        ' or _5 at exactly triangle12_1's position means the slot is taken, so the tile is sent
        ' back and the handler ends. The name test is needed because triangle12_1 is itself in
        ' this list and is disabled once it snaps.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                triangle12_1.Enabled = True
                                triangle12_1.Top = triangle12_2.Top
                                triangle12_1.Left = triangle12_2.Left
                                triangle12_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' Builds the exercise for the first placement. Row one always shows the left neighbour's
        ' chiffre2d against chiffre1g. operation picks the sign and order: 1 adds, 2 subtracts and
        ' 4 divides with the larger value first, and 3 multiplies in a random order.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for each successful drop; this handler does
            ' not close earlier ones.
            Dim resultat As New calculseul
            resultat.Show()
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes into chiffre1. Example: chiffre2d = 7 and chiffre1g = 1
                ' show 7 - 1, while chiffre2d = 0 takes the Else branch and shows 1 - 0.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and decides which value is printed first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If

            ' Row two, only when a right neighbour was found: chiffre3g against chiffre1d, ordered
            ' per operation exactly as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If

            End If
            ' Row three, only when a neighbour below was found: chiffre4h against chiffre1b, with
            ' the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show / in both operands and the answer box, and the answer
            ' box is disabled so it takes no input.
            If trd1 = 0 Then

                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If

            ' total is disabled only when neither extra row exists, leaving the first row's answer
            ' alone.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by x. m3
            ' to m6 are set only for rows that have a neighbour, so blanked rows get no prefix.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second placement, tried only when the first did not snap: triangle12_1 dropped just left
        ' of a placed even-suffixed tile. The anchor's g edge is paired with chiffre1d, and the
        ' same socle1 height limit applies.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Same 10 px window, now around the slot 30 px left of the anchor.
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 104 give 165 - 170 = -5 and 4, so the tile snaps to Left
                                ' 170, Top 100.
                                If triangle12_1.Top - ctrl.Top <= 10 And triangle12_1.Top - ctrl.Top >= -10 And triangle12_1.Left - (ctrl.Left - 30) <= 10 And triangle12_1.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Codes 3 and 4 accept. Other codes send the tile back and end
                                    ' the handler without re-enabling it.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_1.Top = ctrl.Top
                                        triangle12_1.Left = ctrl.Left - 30
                                        triangle12_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' With the tile left of the anchor, looks for another placed tile exactly 30 px
            ' further left with the same Top. Its d edge is accepted for codes 1 and 4, and its
            ' value chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' Neighbour below, by the same rule as in the first placement: Top + 53, same Left,
            ' codes 2 and 4, value in chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle12_1.Top + 53 = ctrl3.Top And triangle12_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same occupancy check as after the first placement: a disabled _1, _3 or _5 tile at
            ' the exact spot undoes the drop.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Form for the second placement. Row one is chiffre2g against chiffre1d, row two is
            ' chiffre3d against chiffre1g, and row three is chiffre4h against chiffre1b, each
            ' ordered per operation as in the first form.
            If trg2 = 1 Then
                Dim resultat2 As New calculseul
                resultat2.Show()
                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        resultat2.chiffre5.Text = chiffre4h
                        resultat2.chiffre6.Text = chiffre1b
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat2.chiffre5.Text = chiffre4h
                            resultat2.chiffre6.Text = chiffre1b
                        Else
                            resultat2.chiffre5.Text = chiffre1b
                            resultat2.chiffre6.Text = chiffre4h
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked and disabled by the same rules as the
                ' first form.
                If trd2 = 0 Then

                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' Third placement, tried when neither side placement snapped: triangle12_1 dropped above a
        ' placed tile. The anchor's h edge is paired with the tile's own chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The window is centred 53 px above the anchor at the same Left.
                                ' Example: an anchor at Top 300, Left 200 and a drop at Top 250,
                                ' Left 207 give 250 - 300 + 53 = 3 and 7, so the tile snaps to Top
                                ' 247, Left 200.
                                If triangle12_1.Top - ctrl.Top + 53 <= 10 And triangle12_1.Top - ctrl.Top + 53 >= -10 And triangle12_1.Left - ctrl.Left <= 10 And triangle12_1.Left - ctrl.Left >= -10 Then


                                    ' Codes 2 and 4 accept. chiffre2h holds the anchor's value for
                                    ' row one.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle12_1.Top = ctrl.Top - 53
                                        triangle12_1.Left = ctrl.Left

                                        triangle12_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Looks for a placed tile exactly 30 px to the left with the same Top, d edge, codes 1
            ' and 4. Acceptance sets trd3 and stores chiffre3d, which the form pairs with
            ' chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle12_1.Left - 30 = ctrl2.Left And triangle12_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Looks for a placed tile exactly 30 px to the right with the same Top, g edge, codes
            ' 3 and 4. Acceptance also sets trd3 and stores chiffre3g, and a wrong code undoes the
            ' placement as in the other checks.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle12_1.Left + 30 = ctrl3.Left And triangle12_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same occupancy check once more, so a slot already holding an odd-suffixed tile is
            ' refused after this placement too.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle12_1.Top = ctrl4.Top And triangle12_1.Left = ctrl4.Left And ctrl4.Name <> "triangle12_1" Then
                                    triangle12_1.Enabled = True
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Form for the third placement: row one pairs chiffre2h with chiffre1b, and row two,
            ' when trd3 is 1, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim resultat3 As New calculseul
                resultat3.Show()
                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2h
                    resultat3.chiffre2.Text = chiffre1b
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat3.chiffre1.Text = chiffre2h
                        resultat3.chiffre2.Text = chiffre1b
                    Else
                        resultat3.chiffre1.Text = chiffre1b
                        resultat3.chiffre2.Text = chiffre2h
                    End If
                    resultat3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        resultat3.chiffre5.Text = chiffre4h
                        resultat3.chiffre6.Text = chiffre1b
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat3.chiffre5.Text = chiffre4h
                            resultat3.chiffre6.Text = chiffre1b
                        Else
                            resultat3.chiffre5.Text = chiffre1b
                            resultat3.chiffre6.Text = chiffre4h
                        End If
                        resultat3.signe3.Text = ":"
                    End If
                End If

                ' Rows and total with no neighbour are blanked and disabled by the same rules as
                ' the other two forms.
                If trd3 = 0 Then

                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Reached only when no check exited early. Any successful placement adds one to
        ' compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was within reach in any of the three scans (a wrong colour would already have
        ' exited), so the tile returns to triangle12_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_1.Top = triangle12_2.Top
            triangle12_1.Left = triangle12_2.Left
        End If

    End Sub


End Class
