' Handles the release of the triangle39_4 piece on Panel1. If the piece was dropped within 10
' pixels of a docking spot beside or below an already placed odd-numbered triangle, it snaps
' there, and the codes on each pair of touching sides are checked. Docking is tried in a fixed
' order: to the right of a neighbour, then to its left, then below it. Each later attempt runs
' only if the earlier ones found nothing. After docking, exact-position searches find the other
' neighbours, and a piece sharing the same spot sends it back. Otherwise one calculseul window
' shows exercises built from the number pairs on the touching sides, and the placement is counted
' in compteur.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

	Private Sub triangle39_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_4.MouseUpEvent
        ' At most one of these windows is created per release, because the three docking branches
        ' below exclude each other. fenetre1 is used when the neighbour is to the left, fenetre2
        ' when it is to the right and fenetre3 when it is above.
        Dim fenetre1, fenetre2, fenetre3 As calculseul
        ' A right-click hides this control and shows triangle39_5 in front. The rest of the handler
        ' does not run afterwards.
        If e.button = 2 Then
            triangle39_4.Visible = False
            triangle39_5.Visible = True
            triangle39_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown. Any other button except 2 also reaches
        ' the placement checks, but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are not declared in this handler, so they are cleared on every release.
        ' Without this, a flag left at 1 by an earlier drop would make this drop open a window or
        ' bump the counter even when nothing docked.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three side values. chiffre1g (9) is paired with a neighbour
        ' on the left, chiffre1d (6) with one on the right, and chiffre1h (3) with one directly
        ' above, whichever branch does the docking.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 3
        ' First docking attempt: the piece goes to the right of a placed triangle. Candidate names
        ' run triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5), so triangle39_4 itself
        ' is never a candidate. Each name is matched against every control in Panel1, so the cost
        ' is 183 names times the panel's control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    ' A disabled control counts as already placed. The second condition only
                    ' allows docking while the piece's Top is above socle1's top minus one
                    ' triangle height.
                    If ctrl.Name = triangle And ctrl.Enabled = False _
                    And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from character 9 drops the 8-letter prefix "triangle". For
                        ' triangle12_3 the suffix is "12_3", so couleur1 becomes "coul12_3d". The
                        ' length 12 only caps the suffix.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        ' couleur1 is set before calling couleur_triangle(), and couleur is tested
                        ' after the distance check.
                        couleur_triangle()
                        ' This is a ±10 pixel window around the spot 30 pixels right of the
                        ' candidate. Example: candidate at Left 100 and Top 200, piece released at
                        ' Left 135 and Top 195. Then 135 - 130 = 5 and 195 - 200 = -5, so the
                        ' piece docks.
                        If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 _
                        And triangle39_4.Left - (ctrl.Left + 30) <= 10 And triangle39_4.Left - (ctrl.Left + 30) >= -10 Then
                            ' Code 4 is accepted on every side tested in this handler. Codes 1, 2
                            ' and 3 are each accepted on one kind of side only: 3 on this kind, 1
                            ' on the next and 2 on the one above.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                ' chiffre must hold the side key before chiffrage() runs. chiffred
                                ' is read right after and copied into chiffre2d for the first
                                ' exercise row.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The piece snaps exactly onto the grid spot. In the example it
                                ' moves to Left 130 and Top 200. This makes the exact-equality
                                ' searches that follow possible.
                                triangle39_4.Top = ctrl.Top
                                triangle39_4.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed, which is the same state the
                                ' searches here look for in other triangles.
                                triangle39_4.Enabled = False
                                trg1 = 1
                            Else
                                ' A matching spot with a wrong code moves the piece to
                                ' triangle39_1's position and leaves at once. No window opens and
                                ' compteur is not incremented.
                                triangle39_4.Top = triangle39_1.Top
                                triangle39_4.Left = triangle39_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The piece already sits on the grid here, so the other neighbour must be found at exactly
        ' 30 pixels to the right with the same Top. No tolerance applies.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: with the piece at Left 130 and Top 200, a disabled odd
                                ' triangle at Left 160 and Top 200 is its neighbour. Its code on
                                ' that side must be 1 or 4.
                                If triangle39_4.Left + 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This mismatch happens after the piece was docked and
                                        ' disabled. So besides moving back, it is re-enabled to be
                                        ' dragged again.
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Third check for this docking: a placed triangle directly above, at exactly 53 pixels
        ' higher with the same Left. Example: a piece at Top 200 and Left 130 looks for Top 147
        ' and Left 130.
        If trg1 = 1 _
        Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b holds the value read from the triangle above.
                                        ' The third exercise row pairs it with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap check against the even-suffixed triangles (2, 4, 6). It runs even when nothing
        ' docked. If a placed one already occupies the exact same spot, the piece is re-enabled,
        ' sent to triangle39_1's position, and the handler exits before any window or count.
        ' triangle39_4 is excluded by name because this loop generates its own name.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_4.Top = ctrl4.Top And _
                            triangle39_4.Left = ctrl4.Left _
                            And ctrl4.Name <> "triangle39_4" Then
                                triangle39_4.Enabled = True
                                triangle39_4.Top = triangle39_1.Top
                                triangle39_4.Left = triangle39_1.Left
                                triangle39_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Each calculseul window has three rows of two numbers and a sign. The first row always
        ' exists once docking succeeded. The second and third rows are filled only when the
        ' matching neighbour flag is 1.
        If trg1 = 1 Then
            fenetre1 = New calculseul()
            fenetre1.Show()
            ' operation selects the exercise type. 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Any other value leaves the first row's fields unset by this code.
            If operation = 1 Then
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is put first, so the difference is not
                ' negative. Example: chiffre2d 4 against chiffre1g 9 shows "9 - 4".
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Example: Rnd() = 0.7 gives 2.4, then 2, so this piece's value is shown
                ' first. Only the factor order changes, not the product.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If

                fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger number is also put first. Example: 3 and 9 show "9 : 3".
                ' Whether it divides evenly depends on the values returned by chiffrage().
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If


            ' The second row pairs the right-hand neighbour's value (chiffre3g) with this piece's
            ' chiffre1d (6), using the same ordering rules per operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the value of the triangle above (chiffre4b) with chiffre1h (3).
            If trh1 = 1 Then

                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4b
                    fenetre1.chiffre6.Text = chiffre1h
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" in both operands and the result box, and the
            ' result box is disabled so it cannot be filled. The total is disabled only when both
            ' extra rows are missing, since a lone first row has nothing to add up.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre followed by " x". The labels of rows shown as "/" are left as they
            ' were.
            If chiffremultiple = 1 Then
                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second docking attempt, run only if the first failed: the piece goes to the left of a
        ' placed odd triangle. The tested code is the candidate's other side, and it must be 1 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False _
                            And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This is the mirror of the first window, centred 30 pixels left
                                ' of the candidate. Example: candidate at Left 100 and Top 200,
                                ' piece at Left 78 and Top 204. Then 78 - 70 = 8 and 204 - 200 =
                                ' 4, so the piece snaps to Left 70 and Top 200.
                                If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 _
                                And triangle39_4.Left - (ctrl.Left - 30) <= 10 And triangle39_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_4.Top = ctrl.Top
                                        triangle39_4.Left = ctrl.Left - 30
                                        triangle39_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this docking path and is not
                                        ' read in this handler.
                                        gauche = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The docking neighbour is now 30 pixels to the right. This search looks for another
            ' placed triangle exactly 30 pixels to the left, whose code must be 3 or 4. Its value
            ' is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle39_4.Left - 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' The check above the piece is the same as in the first branch: 53 pixels up, same
            ' Left, code 2 or 4, value in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same overlap check with even-suffixed triangles runs again, because the piece
            ' may have just been snapped onto an occupied spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And _
                                triangle39_4.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    triangle39_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' In this window the right-hand neighbour's chiffre2g is paired with chiffre1d (6),
            ' the left-hand chiffre3d with chiffre1g (9), and the one above with chiffre1h (3).
            ' The sides are mirrored compared with fenetre1.
            If trg2 = 1 Then
                fenetre2 = New calculseul()
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4b
                        fenetre2.chiffre6.Text = chiffre1h
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third docking attempt, run only when both side attempts failed: the piece goes directly
        ' below a placed odd triangle. The candidate's code on that side must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False _
                            And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The spot is 53 pixels below the candidate with the same Left,
                                ' within ±10. Example: candidate at Top 100 and Left 200, piece at
                                ' Top 160 and Left 195. Then 160 - 100 - 53 = 7 and 195 - 200 =
                                ' -5, so the piece snaps to Top 153 and Left 200.
                                If triangle39_4.Top - ctrl.Top - 53 <= 10 And triangle39_4.Top - ctrl.Top - 53 >= -10 _
                                And triangle39_4.Left - ctrl.Left <= 10 And triangle39_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_4.Top = ctrl.Top + 53
                                        triangle39_4.Left = ctrl.Left
                                        triangle39_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' With the docking neighbour above, the side searches look 30 pixels left for code 3
            ' or 4 (value in chiffre3d). The next search looks 30 pixels right for code 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle39_4.Left - 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This branch has no search above, since the docking neighbour is already there. The
            ' right-hand value goes to chiffre4g instead.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle39_4.Left + 30 = ctrl3.Left And triangle39_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check is repeated for the spot chosen by the downward docking.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And _
                                triangle39_4.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    triangle39_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Here the first row pairs chiffre2b from the triangle above with chiffre1h (3). The
            ' second row pairs chiffre3d with chiffre1g (9).
            If trg3 = 1 Then
                fenetre3 = New calculseul()
                fenetre3.Show()
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2b
                    fenetre3.chiffre2.Text = chiffre1h
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If
                ' Unlike the other two windows, the third row here holds the right-hand
                ' neighbour's chiffre4g paired with chiffre1d (6), not a value from above.
                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4g
                        fenetre3.chiffre6.Text = chiffre1d
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No docking spot was within reach, so the piece is moved to triangle39_1's position.
        ' Nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_4.Top = triangle39_1.Top
            triangle39_4.Left = triangle39_1.Left
        End If
        ' Any successful docking that got past the overlap check adds one to compteurtriangle and
        ' shows the new total in compteur. Earlier exits never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
