' Handles the mouse release on the triangle54_3 tile inside Panel1. A right click swaps the tile
' for triangle54_4. Any other release tries up to three placements, in this order: to the right of
' an already placed (disabled) tile, then to its left, then 53 pixels above it. Each accepted
' placement snaps the tile into place, scans for more exact neighbours, and opens a calculseul
' form with up to three operand rows. A drop is rejected, and the tile moved back to
' triangle54_2's position, when a couleur value is not allowed or another tile already sits on the
' spot. All of this runs through form-wide fields: the tr* flags, chiffre*, couleur, couleur1 and
' chiffre. These are shared with couleur_triangle and chiffrage, so each step has to set couleur1
' or chiffre before the call and read the result afterwards.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Every outcome ends in one of three ways: the tile is snapped and disabled, it is moved to
    ''' triangle54_2's Top/Left, or it stays where it was dropped. Only a snap that survives the
    ''' neighbour and overlap checks shows a calculseul form and advances compteurtriangle.
    ''' </summary>
    Private Sub triangle54_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_3.MouseUpEvent

        'clic droit 

        If e.button = 2 Then

            ' A right click (button 2) brings triangle54_4 to the front in place of this tile. The
            ' snap checks below do not run for triangle54_3.
            triangle54_3.Visible = False
            triangle54_4.Visible = True
            triangle54_4.BringToFront()
            ' Leaving here skips the flag reset below, so the tr* fields keep whatever the
            ' previous release left in them.
            Exit Sub
        End If

        'fin clic droit 


        If e.button = 1 Then

            ' Only button 1 clears _mouseDown. A release with any other button value besides 2
            ' still runs all of the placement logic below without clearing it.
            _mouseDown = False


        End If

        ' The tr* values are form fields, not locals, so they must be zeroed on every release.
        ' Otherwise a flag from an earlier drop would send the later "If trg1 = 0" and "If trg1 =
        ' 0 And trg2 = 0" branches down the wrong path.
        trg1 = 0
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0


        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own fixed values, which the form rows pair with neighbour values.
        ' For example, chiffre1g (9) is paired with the anchor's d value in the first placement,
        ' and chiffre1b (3) is paired with any h value.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 3

        ' There are 61 × 3 = 183 candidate names with even suffixes (2, 4, 6). Each name triggers
        ' a full pass over Panel1.Controls, because controls are found by comparing Name rather
        ' than by a direct lookup.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Disabled controls are treated as already placed tiles. Only anchors
                        ' whose Top is above socle1.Top - triangle1_1.Height are considered, so
                        ' tiles lying lower than that line are ignored in this first scan.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' "triangle" is 8 characters long, so Mid from position 9 returns the
                            ' rest of the name. For "triangle12_4" that is "12_4", which gives
                            ' "coul12_4d". A length of 12 is enough for any of these suffixes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so the call must come after
                            ' couleur1 is set for the current candidate.
                            couleur_triangle()

                            ' The tile counts as touching when it is within ±10 px of the spot 30
                            ' px to the right of the anchor. Example: with ctrl at Left 100 and
                            ' Top 200, a drop at Left 135 and Top 195 gives differences of 5 and
                            ' -5, which are accepted. A drop at Left 145 gives 15, which is
                            ' ignored.
                            If (triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10) And (triangle54_3.Left - (ctrl.Left + 30) <= 10 And triangle54_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' For this side only couleur 1 or 4 is accepted. Any other value
                                ' rejects the whole drop immediately, even if another anchor later
                                ' in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffre gets the same key as couleur1 so that chiffrage
                                    ' works on this anchor. Its chiffred result is saved before
                                    ' any later chiffrage call can replace it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The tile snaps to the exact offset, not just within
                                    ' tolerance. The neighbour and overlap checks that follow use
                                    ' exact equality (Left ± 30, Top + 53, same Top/Left), so they
                                    ' only match after this step.
                                    triangle54_3.Top = ctrl.Top
                                    triangle54_3.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed, so the scans of other
                                    ' tiles will treat it as an anchor. The overlap scan below
                                    ' skips it by name.
                                    triangle54_3.Enabled = False
                                    trg1 = 1


                                Else

                                    ' A rejected drop sends the tile to triangle54_2's position.
                                    ' Exit Sub then skips the calculseul form and the counter.
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This second-row search only runs once the first placement has snapped the tile. It looks
        ' for a placed tile exactly one 30 px step further right and pairs that tile's g value
        ' with chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact match on the snapped position. Example: if the tile now
                                ' sits at Left 130 and Top 200, the neighbour must be at Left 160
                                ' and Top 200 exactly.
                                If triangle54_3.Left + 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                    ' Any couleur from 1 to 4 is accepted here. Any other value
                                    ' undoes the placement that was already accepted, even though
                                    ' the first anchor matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' Saved in its own field because the h search below calls
                                        ' chiffrage again.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        ' The tile was disabled when it snapped, so it is
                                        ' re-enabled here to let it be dragged again after being
                                        ' moved back.
                                        triangle54_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\


        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' The h neighbour must sit directly below, 53 px lower at the same
                                ' Left. Example: with the tile at Top 200 and Left 130, it must be
                                ' at Top 253 and Left 130. Its value is paired with chiffre1b.
                                If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then

                                    ' Only couleur 3 or 4 is accepted for this side.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h is shared by all three placements, so
                                        ' whichever branch runs last sets the value shown in row
                                        ' three.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        triangle54_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\

        For h = 1 To 61 Step 1
            ' This pass checks the odd-suffix names (1, 3, 5). It runs whether or not a placement
            ' was found, and rejects the drop if a placed tile occupies exactly the same Top/Left.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps the tile from colliding with itself. Because
                            ' triangle54_3 has an odd suffix it appears in this scan, and after
                            ' snapping it is disabled.
                            If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                ' Moving the tile back and re-enabling it makes the overlap act as
                                ' a full rejection: no form opens and the counter does not change.
                                triangle54_3.Enabled = True
                                triangle54_3.Top = triangle54_2.Top
                                triangle54_3.Left = triangle54_2.Left
                                triangle54_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '\\\\\\\\\\\\\\\\\\\\\\\\\\\



        If trg1 = 1 Then

            ' A new calculseul instance is created for each successful drop, so earlier forms stay
            ' open on their own.
            Dim calcul As New calculseul

            With calcul
                ' The form is shown before its labels are filled. Show does not block, so the
                ' assignments below run right away on the visible form.
                .Show()


                ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication, 4
                ' division. Any other value leaves row one unset.
                If (operation = 1) Then
                    .chiffre1.Text = chiffre2d
                    .chiffre2.Text = chiffre1g
                    .signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' For subtraction the larger value goes first. Example: if chiffre2d holds 4,
                    ' then 4 > 9 is false, so the row reads 9 - 4.
                    If chiffre2d > chiffre1g Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else
                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d

                    End If
                    .signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2. For
                    ' example, 0.7 gives Int(2.4) = 2, which swaps the operand order at random.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else

                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d
                    End If


                    .signe1.Text = "x"

                ElseIf (operation = 4) Then

                    ' Division also puts the larger operand first, the same way as subtraction.
                    If chiffre2d > chiffre1g Then
                        .chiffre1.Text = chiffre2d
                        .chiffre2.Text = chiffre1g
                    Else
                        .chiffre1.Text = chiffre1g
                        .chiffre2.Text = chiffre2d

                    End If
                    .signe1.Text = ":"
                End If


                ' Row two is filled only when the second-row neighbour was found. Otherwise the
                ' "/" block below fills it.
                If trd1 = 1 Then


                    If (operation = 1) Then
                        .chiffre3.Text = chiffre3g
                        .chiffre4.Text = chiffre1d
                        .signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3g > chiffre1d Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else
                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g

                        End If
                        .signe2.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else

                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g
                        End If


                        .signe2.Text = "x"

                    ElseIf (operation = 4) Then

                        If chiffre3g > chiffre1d Then
                            .chiffre3.Text = chiffre3g
                            .chiffre4.Text = chiffre1d
                        Else
                            .chiffre3.Text = chiffre1d
                            .chiffre4.Text = chiffre3g

                        End If
                        .signe2.Text = ":"
                    End If

                End If

                ' Row three pairs the h value found below with this tile's chiffre1b, and uses the
                ' same operation rules as row one.
                If trh1 = 1 Then

                    If (operation = 1) Then
                        .chiffre5.Text = chiffre4h
                        .chiffre6.Text = chiffre1b
                        .signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If
                        .signe3.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If


                        .signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If chiffre4h > chiffre1b Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                        Else
                            .chiffre5.Text = chiffre1b
                            .chiffre6.Text = chiffre4h
                        End If
                        .signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" and a disabled result box, so only the rows that have
                ' operands can be answered.
                If trd1 = 0 Then
                    .chiffre3.Text = "/"
                    .chiffre4.Text = "/"
                    .resultat2.Text = "/"

                    .resultat2.Enabled = False

                End If

                If trh1 = 0 Then
                    .chiffre5.Text = "/"
                    .chiffre6.Text = "/"
                    .resultat3.Text = "/"

                    .resultat3.Enabled = False
                End If
                ' total is disabled only when both extra rows are missing, which leaves a single
                ' operation on the form.
                If trd1 = 0 And trh1 = 0 Then
                    .total.Text = "/"

                    .total.Enabled = False
                End If


                ' When chiffremultiple is 1, each operand label present gets nombrechiffre
                ' followed by " x". The m3–m6 labels are set only for rows that exist.
                If chiffremultiple = 1 Then
                    .m1.Text = nombrechiffre & " " & "x"
                    .m2.Text = nombrechiffre & " " & "x"

                    If trd1 = 1 Then
                        .m3.Text = nombrechiffre & " " & "x"
                        .m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh1 = 1 Then
                        .m5.Text = nombrechiffre & " " & "x"
                        .m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End With

        End If

        '________________________________________________________________________________________________


        If trg1 = 0 Then

            '_______________________________________________________________________________________________________

            For a = 1 To 61 Step 1
                ' Second placement, tried only when the first did not snap: the tile is placed 30
                ' px to the left of a placed anchor, and the anchor's g value is paired with
                ' chiffre1d.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same ±10 px tolerance, aimed at ctrl.Left - 30. Example: with
                                ' ctrl at Left 100, a drop at Left 65 gives a difference of -5,
                                ' which is accepted, and the tile snaps to Left 70.
                                If (triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10) And (triangle54_3.Left - (ctrl.Left - 30) <= 10 And triangle54_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Any couleur from 1 to 4 is accepted for the g side. Any
                                    ' other value rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg


                                        triangle54_3.Top = ctrl.Top
                                        triangle54_3.Left = ctrl.Left - 30

                                        triangle54_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this method.
                                        gauche = 1

                                    Else

                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The next neighbour is looked for one more step to the left. Its d value is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Exact match. Example: with the tile at Left 70, the
                                    ' neighbour must be at Left 40 with the same Top.
                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                        ' The d side again accepts only couleur 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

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
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    ' The same below-check as in the first placement: 53 px down,
                                    ' same Left, couleur 3 or 4.
                                    If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan runs again for this placement, and also when nothing snapped, in
            ' which case the tile is still at its drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form layout is the same as in the first placement, but the pairs are chiffre2g
            ' with chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                With calcul

                    .Show()

                    If (operation = 1) Then
                        .chiffre1.Text = chiffre2g
                        .chiffre2.Text = chiffre1d
                        .signe1.Text = "+"
                    ElseIf (operation = 2) Then
                        ' Larger first, as before. Example: if chiffre2g holds 5, 5 > 2 is true,
                        ' so the row reads 5 - 2.
                        If chiffre2g > chiffre1d Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else
                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g

                        End If
                        .signe1.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else

                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g
                        End If


                        .signe1.Text = "x"

                    ElseIf (operation = 4) Then

                        If chiffre2g > chiffre1d Then
                            .chiffre1.Text = chiffre2g
                            .chiffre2.Text = chiffre1d
                        Else
                            .chiffre1.Text = chiffre1d
                            .chiffre2.Text = chiffre2g

                        End If
                        .signe1.Text = ":"
                    End If

                    ' Row two depends on trd2, which was set only by the left-neighbour search of
                    ' this placement.
                    If trd2 = 1 Then

                        If (operation = 1) Then
                            .chiffre3.Text = chiffre3d
                            .chiffre4.Text = chiffre1g
                            .signe2.Text = "+"
                        ElseIf (operation = 2) Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "-"

                        ElseIf (operation = 3) Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If


                            .signe2.Text = "x"

                        ElseIf (operation = 4) Then

                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = ":"
                        End If
                    End If

                    ' Row three depends on trh2, which was set only by the below-check of this
                    ' placement.
                    If trh2 = 1 Then
                        If (operation = 1) Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                            .signe3.Text = "+"
                        ElseIf (operation = 2) Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "-"

                        ElseIf (operation = 3) Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If


                            .signe3.Text = "x"

                        ElseIf (operation = 4) Then

                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = ":"
                        End If
                    End If

                    ' Unused rows are blanked with "/" and disabled, the same as in the first
                    ' placement.
                    If trd2 = 0 Then
                        .chiffre3.Text = "/"
                        .chiffre4.Text = "/"
                        .resultat2.Text = "/"

                        .resultat2.Enabled = False

                    End If

                    If trh2 = 0 Then
                        .chiffre5.Text = "/"
                        .chiffre6.Text = "/"
                        .resultat3.Text = "/"

                        .resultat3.Enabled = False
                    End If
                    If trd2 = 0 And trh2 = 0 Then
                        .total.Text = "/"

                        .total.Enabled = False
                    End If


                    ' The multiplier labels follow the same row rules as the first placement.
                    If chiffremultiple = 1 Then
                        .m1.Text = nombrechiffre & " " & "x"
                        .m2.Text = nombrechiffre & " " & "x"

                        If trd2 = 1 Then
                            .m3.Text = nombrechiffre & " " & "x"
                            .m4.Text = nombrechiffre & " " & "x"
                        End If

                        If trh2 = 1 Then
                            .m5.Text = nombrechiffre & " " & "x"
                            .m6.Text = nombrechiffre & " " & "x"
                        End If

                    End If

                End With
            End If
        End If
        '################################################################################################

        If trg1 = 0 And trg2 = 0 Then


            ' Third placement, tried only when neither side placement snapped: the tile sits 53 px
            ' above a placed anchor, and the anchor's h value is paired with chiffre1b.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Top - ctrl.Top + 53 is near zero when the tile is about 53 px
                                ' above the anchor. Example: with ctrl.Top 300 and a drop at Top
                                ' 250, 250 - 300 + 53 = 3, which is within ±10, and the tile snaps
                                ' to Top 247.
                                If (triangle54_3.Top - ctrl.Top + 53 <= 10 And triangle54_3.Top - ctrl.Top + 53 >= -10) And (triangle54_3.Left - ctrl.Left <= 10 And triangle54_3.Left - ctrl.Left >= -10) Then

                                    ' The h side accepts only couleur 3 or 4, the same as the
                                    ' below-checks of the other placements.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh


                                        ' The tile snaps exactly above the anchor, keeping the
                                        ' anchor's Left, so the side checks below can use exact
                                        ' equality.
                                        triangle54_3.Top = ctrl.Top - 53
                                        triangle54_3.Left = ctrl.Left

                                        triangle54_3.Enabled = False
                                        trg3 = 1


                                    Else

                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left neighbour search: a placed tile at exactly Left - 30 and the same Top. Its
            ' d value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This search looks to the right at exactly Left + 30, keyed on the g side.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle54_3.Left + 30 = ctrl3.Left And triangle54_3.Top = ctrl3.Top Then

                                        ' Any couleur from 1 to 4 is accepted. Any other value
                                        ' moves the tile back and re-enables it.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap scan for the third placement, using the same exclusion of the tile's own
            ' name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then

                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form is filled from chiffre2h with chiffre1b in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4h with chiffre1b in row three.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                With calcul
                    .Show()

                    If (operation = 1) Then
                        .chiffre1.Text = chiffre2h
                        .chiffre2.Text = chiffre1b
                        .signe1.Text = "+"
                    ElseIf (operation = 2) Then
                        ' Larger first for subtraction. Example: if chiffre2h holds 7, 7 > 3 is
                        ' true, so the row reads 7 - 3.
                        If chiffre2h > chiffre1b Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else
                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h

                        End If
                        .signe1.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else

                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h
                        End If


                        .signe1.Text = "x"

                    ElseIf (operation = 4) Then

                        If chiffre2h > chiffre1b Then
                            .chiffre1.Text = chiffre2h
                            .chiffre2.Text = chiffre1b
                        Else
                            .chiffre1.Text = chiffre1b
                            .chiffre2.Text = chiffre2h

                        End If
                        .signe1.Text = ":"
                    End If

                    ' Row two appears when trd3 was set by either neighbour search of this
                    ' placement.
                    If trd3 = 1 Then

                        If (operation = 1) Then
                            .chiffre3.Text = chiffre3d
                            .chiffre4.Text = chiffre1g
                            .signe2.Text = "+"
                        ElseIf (operation = 2) Then
                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = "-"

                        ElseIf (operation = 3) Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If


                            .signe2.Text = "x"

                        ElseIf (operation = 4) Then

                            If chiffre3d > chiffre1g Then
                                .chiffre3.Text = chiffre3d
                                .chiffre4.Text = chiffre1g
                            Else
                                .chiffre3.Text = chiffre1g
                                .chiffre4.Text = chiffre3d
                            End If
                            .signe2.Text = ":"
                        End If
                    End If

                    ' Row three is gated by trh3, which is reset at the top of this method.
                    If trh3 = 1 Then
                        If (operation = 1) Then
                            .chiffre5.Text = chiffre4h
                            .chiffre6.Text = chiffre1b
                            .signe3.Text = "+"
                        ElseIf (operation = 2) Then
                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = "-"

                        ElseIf (operation = 3) Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If


                            .signe3.Text = "x"

                        ElseIf (operation = 4) Then

                            If chiffre4h > chiffre1b Then
                                .chiffre5.Text = chiffre4h
                                .chiffre6.Text = chiffre1b
                            Else
                                .chiffre5.Text = chiffre1b
                                .chiffre6.Text = chiffre4h
                            End If
                            .signe3.Text = ":"
                        End If
                    End If

                    ' Rows without operands are blanked with "/" and their result boxes disabled.
                    If trd3 = 0 Then
                        .chiffre3.Text = "/"
                        .chiffre4.Text = "/"
                        .resultat2.Text = "/"

                        .resultat2.Enabled = False

                    End If

                    If trh3 = 0 Then
                        .chiffre5.Text = "/"
                        .chiffre6.Text = "/"
                        .resultat3.Text = "/"

                        .resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        .total.Text = "/"

                        .total.Enabled = False
                    End If

                    ' The multiplier labels use nombrechiffre for each row shown.
                    If chiffremultiple = 1 Then
                        .m1.Text = nombrechiffre & " " & "x"
                        .m2.Text = nombrechiffre & " " & "x"

                        If trd3 = 1 Then
                            .m3.Text = nombrechiffre & " " & "x"
                            .m4.Text = nombrechiffre & " " & "x"
                        End If

                        If trh3 = 1 Then
                            .m5.Text = nombrechiffre & " " & "x"
                            .m6.Text = nombrechiffre & " " & "x"
                        End If

                    End If
                End With
            End If
        End If
        '____________________________________________________________________________________________

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' compteurtriangle counts drops that ended in a snapped placement. Rejected drops
            ' leave through Exit Sub before reaching this line, so they are never counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was within tolerance for any of the three placements, so the tile returns to
        ' triangle54_2's position without a form opening.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_3.Top = triangle54_2.Top
            triangle54_3.Left = triangle54_2.Left

        End If


    End Sub

End Class
