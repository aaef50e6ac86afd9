' Handles the release of the mouse on the triangle9_5 tile: it tries to snap the tile against a
' tile already placed in Panel1, checks that every touching side is compatible, and on success
' opens a calculseul window filled with number pairs and operators. Three placement attempts run
' in a fixed order: beside a tile on its left, then beside a tile on its right, then on top of a
' tile below. A later attempt runs only if the earlier ones found no anchor. Each attempt finds
' tiles by building their names and scanning Panel1.Controls. It reads side codes through
' couleur1, couleur_triangle() and couleur, and side numbers through chiffre, chiffrage() and the
' chiffred, chiffreg and chiffreh fields. A clash or an occupied spot sends the tile back to
' triangle9_2's position, and only a completed placement increments compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle9_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_5.MouseUpEvent
        ' Button 2 (the right button) hides this tile and shows triangle9_6 in front of the other
        ' controls. The placement logic below does not run afterwards.
        If e.button = 2 Then
            triangle9_5.Visible = False
            triangle9_6.Visible = True
            triangle9_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 2 still runs the placement
        ' logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' None of these flags is declared in this method, so each release clears them first. A
        ' value of 1 left over from an earlier drop would otherwise open a form or raise the
        ' counter for a placement that did not happen. trg1, trg2 and trg3 record whether attempts
        ' one, two and three found an anchor. The other flags record whether a second or third
        ' pair of sides was matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle9_5's own side numbers, each paired in the form with the facing side
        ' of a neighbour. chiffre1g pairs with a tile on its left, chiffre1d with a tile on its
        ' right, and chiffre1b with the tile below it in every attempt.
        chiffre1g = 9
        chiffre1d = 5
        chiffre1b = 4
        ' First attempt: look for a placed tile that triangle9_5 can sit to the right of.
        ' Candidates are index 1 to 61 with suffix 2, 4 or 6, which makes 183 names. Each name is
        ' looked up by scanning every control in Panel1, so a name with no control is simply
        ' skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed only when it is disabled and its Top lies above
                        ' socle1.Top minus triangle1_1.Height. Tiles resting lower than that can
                        ' never serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur1 must be set before
                            ' couleur_triangle() runs, because couleur is read straight after the
                            ' call.
                            couleur1 = ("coul" & Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' The target spot is 30 to the right of the candidate at the same Top,
                            ' and a release within 10 either way on both axes counts as a hit.
                            ' Example: a candidate at Left 200, Top 100 gives a target of Left
                            ' 230. A release at Left 236, Top 95 gives differences of 6 and -5, so
                            ' the tile snaps to 230, 100.
                            If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left + 30) <= 10 And triangle9_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right-side entry must hold code 3 or 4. Any other
                                ' code sends the tile back to triangle9_2's position and leaves
                                ' the handler without opening a form or changing the counter.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same side entry as couleur1. chiffrage()
                                    ' must run before chiffred is read, and that value becomes the
                                    ' anchor's number in the first pair.
                                    chiffre = ("coul" & Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle9_5.Top = ctrl.Top
                                    triangle9_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the scans look for on other tiles. The scan goes on
                                    ' after this snap, so later candidates are compared with the
                                    ' new position.
                                    triangle9_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only after an anchor is found is the tile directly to the right checked. Exact equality
        ' works here because triangle9_5 now has coordinates copied from its anchor. This
        ' neighbour scan does not apply the socle1 height limit; being disabled is enough.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If triangle9_5.Left + 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                    ' A right-hand neighbour must show code 1 or 4 on its
                                    ' left-side entry. A clash undoes the snap, enables the tile
                                    ' again and exits, so a half-checked placement never reaches
                                    ' the form or the counter.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The same check runs for the tile directly below, which must start exactly 53 lower at
        ' the same Left. Its entry must hold code 2 or 4, and its number goes into chiffre4h for
        ' the third pair.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        triangle9_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Whatever happened above, a spot that is already taken is refused. Any disabled tile with
        ' suffix 1, 3 or 5 at exactly the same Top and Left sends triangle9_5 back to
        ' triangle9_2's position, enabled again. triangle9_5's own name is excluded because it is
        ' disabled after a snap and would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                triangle9_5.Enabled = True
                                triangle9_5.Top = triangle9_2.Top
                                triangle9_5.Left = triangle9_2.Left
                                triangle9_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, a new calculseul window is shown and its rows are filled. Show
        ' returns at once, so the fields are set while the window is already visible, and the
        ' handler carries on. The first row pairs chiffre2d from the anchor with chiffre1g.
        If trg1 = 1 Then
            Dim cg As New calculseul
            cg.Show()
            ' operation picks the sign of every row. Code 1 adds in the order found, codes 2 and 4
            ' put the larger number first, and code 3 picks the order at random. Example:
            ' chiffre2d 3 and chiffre1g 9 under code 2 show 9 - 3. Equal values take the else
            ' branch, which gives the same display either way.
            If operation = 1 Then
                cg.chiffre1.Text = chiffre2d
                cg.chiffre2.Text = chiffre1g
                cg.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    cg.chiffre1.Text = chiffre2d
                    cg.chiffre2.Text = chiffre1g
                Else
                    cg.chiffre1.Text = chiffre1g
                    cg.chiffre2.Text = chiffre2d
                End If
                cg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2 * Rnd() + 1) is 1 or 2. A value of 1 puts the
                ' neighbour's number first and 2 swaps the pair.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cg.chiffre1.Text = chiffre2d
                    cg.chiffre2.Text = chiffre1g
                Else
                    cg.chiffre1.Text = chiffre1g
                    cg.chiffre2.Text = chiffre2d
                End If
                cg.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cg.chiffre1.Text = chiffre2d
                    cg.chiffre2.Text = chiffre1g
                Else
                    cg.chiffre1.Text = chiffre1g
                    cg.chiffre2.Text = chiffre2d
                End If
                cg.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same sign rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    cg.chiffre3.Text = chiffre3g
                    cg.chiffre4.Text = chiffre1d
                    cg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cg.chiffre3.Text = chiffre3g
                        cg.chiffre4.Text = chiffre1d
                    Else
                        cg.chiffre3.Text = chiffre1d
                        cg.chiffre4.Text = chiffre3g
                    End If
                    cg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cg.chiffre3.Text = chiffre3g
                        cg.chiffre4.Text = chiffre1d
                    Else
                        cg.chiffre3.Text = chiffre1d
                        cg.chiffre4.Text = chiffre3g
                    End If
                    cg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cg.chiffre3.Text = chiffre3g
                        cg.chiffre4.Text = chiffre1d
                    Else
                        cg.chiffre3.Text = chiffre1d
                        cg.chiffre4.Text = chiffre3g
                    End If
                    cg.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the tile below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    cg.chiffre5.Text = chiffre4h
                    cg.chiffre6.Text = chiffre1b
                    cg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cg.chiffre5.Text = chiffre4h
                        cg.chiffre6.Text = chiffre1b
                    Else
                        cg.chiffre5.Text = chiffre1b
                        cg.chiffre6.Text = chiffre4h
                    End If
                    cg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cg.chiffre5.Text = chiffre4h
                        cg.chiffre6.Text = chiffre1b
                    Else
                        cg.chiffre5.Text = chiffre1b
                        cg.chiffre6.Text = chiffre4h
                    End If
                    cg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cg.chiffre5.Text = chiffre4h
                        cg.chiffre6.Text = chiffre1b
                    Else
                        cg.chiffre5.Text = chiffre1b
                        cg.chiffre6.Text = chiffre4h
                    End If
                    cg.signe3.Text = ":"
                End If
            End If
            ' Rows with no matched neighbour show slashes, and their result boxes are disabled so
            ' they cannot be filled in.
            If trd1 = 0 Then
                cg.chiffre3.Text = "/"
                cg.chiffre4.Text = "/"
                cg.resultat2.Text = "/"
                cg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cg.chiffre5.Text = "/"
                cg.chiffre6.Text = "/"
                cg.resultat3.Text = "/"
                cg.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box is disabled as well. If either
            ' extra row is in use, total keeps its normal state.
            If trd1 = 0 And trh1 = 0 Then
                cg.total.Text = "/"
                cg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of every row in use get nombrechiffre
            ' followed by " x". Labels of unused rows are not touched here.
            If chiffremultiple = 1 Then
                cg.m1.Text = nombrechiffre & " x"
                cg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cg.m3.Text = nombrechiffre & " x"
                    cg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cg.m5.Text = nombrechiffre & " x"
                    cg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, which runs only when the first found no anchor: look for a placed tile
        ' that triangle9_5 can sit to the left of, at 30 to its left with the same Top and the
        ' same tolerance of 10. The anchor's left-side entry must hold code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                If triangle9_5.Top - ctrl.Top <= 10 And triangle9_5.Top - ctrl.Top >= -10 And triangle9_5.Left - (ctrl.Left - 30) <= 10 And triangle9_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_5.Top = ctrl.Top
                                        triangle9_5.Left = ctrl.Left - 30
                                        triangle9_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour checked next lies exactly 30 to the left of the snapped tile. It must
            ' show code 3 or 4 on its right-side entry, and its number is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile below is checked under the same rules as in the first attempt: exactly 53
            ' lower at the same Left, with code 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If triangle9_5.Top + 53 = ctrl3.Top And triangle9_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupied-spot check repeats for this attempt and must pass before any form
            ' opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs chiffre2g from the anchor with chiffre1d, since the anchor now
            ' lies on triangle9_5's right.
            If trg2 = 1 Then
                Dim cd As New calculseul
                cd.Show()
                If operation = 1 Then
                    cd.chiffre1.Text = chiffre2g
                    cd.chiffre2.Text = chiffre1d
                    cd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cd.chiffre1.Text = chiffre2g
                        cd.chiffre2.Text = chiffre1d
                    Else
                        cd.chiffre1.Text = chiffre1d
                        cd.chiffre2.Text = chiffre2g
                    End If
                    cd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cd.chiffre1.Text = chiffre2g
                        cd.chiffre2.Text = chiffre1d
                    Else
                        cd.chiffre1.Text = chiffre1d
                        cd.chiffre2.Text = chiffre2g
                    End If
                    cd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cd.chiffre1.Text = chiffre2g
                        cd.chiffre2.Text = chiffre1d
                    Else
                        cd.chiffre1.Text = chiffre1d
                        cd.chiffre2.Text = chiffre2g
                    End If
                    cd.signe1.Text = ":"
                End If
                ' The second row comes from the left-hand neighbour, with chiffre3d paired against
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cd.chiffre3.Text = chiffre3d
                        cd.chiffre4.Text = chiffre1g
                        cd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cd.chiffre3.Text = chiffre3d
                            cd.chiffre4.Text = chiffre1g
                        Else
                            cd.chiffre3.Text = chiffre1g
                            cd.chiffre4.Text = chiffre3d
                        End If
                        cd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cd.chiffre3.Text = chiffre3d
                            cd.chiffre4.Text = chiffre1g
                        Else
                            cd.chiffre3.Text = chiffre1g
                            cd.chiffre4.Text = chiffre3d
                        End If
                        cd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cd.chiffre3.Text = chiffre3d
                            cd.chiffre4.Text = chiffre1g
                        Else
                            cd.chiffre3.Text = chiffre1g
                            cd.chiffre4.Text = chiffre3d
                        End If
                        cd.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        cd.chiffre5.Text = chiffre4h
                        cd.chiffre6.Text = chiffre1b
                        cd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cd.chiffre5.Text = chiffre4h
                            cd.chiffre6.Text = chiffre1b
                        Else
                            cd.chiffre5.Text = chiffre1b
                            cd.chiffre6.Text = chiffre4h
                        End If
                        cd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cd.chiffre5.Text = chiffre4h
                            cd.chiffre6.Text = chiffre1b
                        Else
                            cd.chiffre5.Text = chiffre1b
                            cd.chiffre6.Text = chiffre4h
                        End If
                        cd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cd.chiffre5.Text = chiffre4h
                            cd.chiffre6.Text = chiffre1b
                        Else
                            cd.chiffre5.Text = chiffre1b
                            cd.chiffre6.Text = chiffre4h
                        End If
                        cd.signe3.Text = ":"
                    End If
                End If
                ' Unused rows get slashes and disabled result boxes, as in the first attempt.
                If trd2 = 0 Then
                    cd.chiffre3.Text = "/"
                    cd.chiffre4.Text = "/"
                    cd.resultat2.Text = "/"
                    cd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cd.chiffre5.Text = "/"
                    cd.chiffre6.Text = "/"
                    cd.resultat3.Text = "/"
                    cd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cd.total.Text = "/"
                    cd.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cd.m1.Text = nombrechiffre & " x"
                    cd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cd.m3.Text = nombrechiffre & " x"
                        cd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cd.m5.Text = nombrechiffre & " x"
                        cd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, which runs only when neither side anchor was found: look for a placed
        ' tile below and snap triangle9_5 53 above it at the same Left. Example: a candidate at
        ' Top 300, Left 120 gives a target Top of 247. A release at Top 250, Left 115 gives 250 -
        ' 300 + 53 = 3 and -5, both within 10, so the tile moves to 247, 120.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                If triangle9_5.Top - ctrl.Top + 53 <= 10 And triangle9_5.Top - ctrl.Top + 53 >= -10 And triangle9_5.Left - ctrl.Left <= 10 And triangle9_5.Left - ctrl.Left >= -10 Then
                                    ' The lower tile's entry must hold code 2 or 4, and its number
                                    ' becomes chiffre2h for the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle9_5.Top = ctrl.Top - 53
                                        triangle9_5.Left = ctrl.Left
                                        triangle9_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_5.Top = triangle9_2.Top
                                        triangle9_5.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left-hand neighbour is checked as in the second attempt: exactly 30 to the left
            ' at the same Top, with code 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle9_5.Left - 30 = ctrl2.Left And triangle9_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then the right-hand neighbour is checked: exactly 30 to the right at the same Top,
            ' with code 1 or 4 on its left-side entry.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle9_5.Left + 30 = ctrl3.Left And triangle9_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_5.Top = triangle9_2.Top
                                            triangle9_5.Left = triangle9_2.Left
                                            triangle9_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupied-spot check runs once more before this attempt's form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_5.Top = ctrl4.Top And triangle9_5.Left = ctrl4.Left And ctrl4.Name <> "triangle9_5" Then
                                    triangle9_5.Enabled = True
                                    triangle9_5.Top = triangle9_2.Top
                                    triangle9_5.Left = triangle9_2.Left
                                    triangle9_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs chiffre2h from the tile below with chiffre1b. The second row
            ' uses chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim ch As New calculseul
                ch.Show()
                If operation = 1 Then
                    ch.chiffre1.Text = chiffre2h
                    ch.chiffre2.Text = chiffre1b
                    ch.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        ch.chiffre1.Text = chiffre2h
                        ch.chiffre2.Text = chiffre1b
                    Else
                        ch.chiffre1.Text = chiffre1b
                        ch.chiffre2.Text = chiffre2h
                    End If
                    ch.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ch.chiffre1.Text = chiffre2h
                        ch.chiffre2.Text = chiffre1b
                    Else
                        ch.chiffre1.Text = chiffre1b
                        ch.chiffre2.Text = chiffre2h
                    End If
                    ch.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ch.chiffre1.Text = chiffre2h
                        ch.chiffre2.Text = chiffre1b
                    Else
                        ch.chiffre1.Text = chiffre1b
                        ch.chiffre2.Text = chiffre2h
                    End If
                    ch.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        ch.chiffre3.Text = chiffre3d
                        ch.chiffre4.Text = chiffre1g
                        ch.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ch.chiffre3.Text = chiffre3d
                            ch.chiffre4.Text = chiffre1g
                        Else
                            ch.chiffre3.Text = chiffre1g
                            ch.chiffre4.Text = chiffre3d
                        End If
                        ch.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ch.chiffre3.Text = chiffre3d
                            ch.chiffre4.Text = chiffre1g
                        Else
                            ch.chiffre3.Text = chiffre1g
                            ch.chiffre4.Text = chiffre3d
                        End If
                        ch.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ch.chiffre3.Text = chiffre3d
                            ch.chiffre4.Text = chiffre1g
                        Else
                            ch.chiffre3.Text = chiffre1g
                            ch.chiffre4.Text = chiffre3d
                        End If
                        ch.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ch.chiffre5.Text = chiffre4h
                        ch.chiffre6.Text = chiffre1b
                        ch.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ch.chiffre5.Text = chiffre4h
                            ch.chiffre6.Text = chiffre1b
                        Else
                            ch.chiffre5.Text = chiffre1b
                            ch.chiffre6.Text = chiffre4h
                        End If
                        ch.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ch.chiffre5.Text = chiffre4h
                            ch.chiffre6.Text = chiffre1b
                        Else
                            ch.chiffre5.Text = chiffre1b
                            ch.chiffre6.Text = chiffre4h
                        End If
                        ch.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ch.chiffre5.Text = chiffre4h
                            ch.chiffre6.Text = chiffre1b
                        Else
                            ch.chiffre5.Text = chiffre1b
                            ch.chiffre6.Text = chiffre4h
                        End If
                        ch.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    ch.chiffre3.Text = "/"
                    ch.chiffre4.Text = "/"
                    ch.resultat2.Text = "/"
                    ch.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ch.chiffre5.Text = "/"
                    ch.chiffre6.Text = "/"
                    ch.resultat3.Text = "/"
                    ch.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    ch.total.Text = "/"
                    ch.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ch.m1.Text = nombrechiffre & " x"
                    ch.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ch.m3.Text = nombrechiffre & " x"
                        ch.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ch.m5.Text = nombrechiffre & " x"
                        ch.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' One placed tile is counted per successful release. Every Exit Sub above skips this step,
        ' so rejected drops never change the count shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the tile returns to triangle9_2's position instead of
        ' staying where it was dropped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_5.Top = triangle9_2.Top
            triangle9_5.Left = triangle9_2.Left
        End If

    End Sub
End Class
