' Handles the mouse release on triangle37_5, which sits on Panel1: a right-button release swaps it
' for triangle37_6, and any other release tries to fit it against a triangle already placed.
' Placed triangles are the disabled Panel1 controls named "triangle<n>_<k>". A side is accepted
' only if couleur, read after couleur_triangle runs on the side name in couleur1, is a compatible
' value; chiffrage then turns the same side name, passed in chiffre, into the number read from
' chiffreg, chiffred or chiffreh. Three placements are tried in order: to the right of a placed
' triangle, to its left, then above it, each followed by exact-position checks for more neighbours
' and for an overlap. A placement opens a calculseul window with one exercise per touching side
' and increments compteurtriangle; a rejection moves the piece to triangle37_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle37_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_5.MouseUpEvent
        ' Button code 2 is the right button; it replaces this piece with triangle37_6 and brings
        ' that one to the front, and no snapping is attempted.
        If e.button = 2 Then
            triangle37_5.Visible = False
            triangle37_6.Visible = True
            triangle37_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. The snap logic below runs for any button
            ' but the right one.
            _mouseDown = False
        End If
        ' The three families of flags record the outcome of each placement attempt: trg* marks the
        ' main contact, trd* a side neighbour and trh* a neighbour below, with suffix 1 for right,
        ' 2 for left and 3 for above. They must start at zero on every release because all later
        ' branches and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's own sides, g for left, d for right and b for bottom; each
        ' exercise pairs one of them with the number read from the side it touches.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 7
        ' Scans every candidate name triangle1_2 through triangle61_6, even suffixes only, and for
        ' each one walks all of Panel1's controls looking for the control with that exact name; a
        ' name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed triangles (disabled) count, and only those whose Top is
                        ' above socle1.Top minus one triangle height; with socle1.Top = 500 and a
                        ' height of 50, a target must have Top below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d", the
                            ' name for that triangle's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested on the next lines, so couleur_triangle has to be
                            ' called after couleur1 is set and before any of those tests.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels, both ways, of the slot 30 pixels
                            ' right of the target at the same Top; a target at Left 200, Top 100
                            ' and a drop at Left 235, Top 95 give 235 - 230 = 5 and 95 - 100 = -5,
                            ' so the drop is inside.
                            If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left + 30) <= 10 And triangle37_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 fit the target's right side; any other
                                ' code within range is a wrong fit.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the side name from chiffre, so chiffre must
                                    ' be set first; its result is then copied from chiffred before
                                    ' another call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_5.Top = ctrl.Top
                                    triangle37_5.Left = ctrl.Left + 30
                                    ' Snaps to the exact slot so the later neighbour checks can
                                    ' compare positions with equality, and disabling the piece
                                    ' marks it as placed for later scans.
                                    triangle37_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour in range sends the piece home and ends the
                                    ' handler at once, so the left and above placements are never
                                    ' tried and the counter is not incremented.
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Having snapped right of a target, looks for a placed triangle exactly 30 pixels further
        ' right at the same Top whose left side touches this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' This scan and the one below have no height limit, unlike the first
                            ' scan, because the piece's position is already fixed.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality is enough here because the piece was moved to exact
                                ' coordinates in the first scan.
                                If triangle37_5.Left + 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                    ' The neighbour's left side must have code 2 or 4; its number
                                    ' goes to chiffre3g and is later paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with the right neighbour undoes the snap: the
                                        ' piece goes back home and is enabled again, since the
                                        ' first scan had disabled it.
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed triangle exactly 53 pixels below at the same Left, whose top side (h)
        ' touches this piece's bottom and needs code 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        triangle37_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-suffixed names: if a placed triangle sits exactly on the
        ' piece's current position, the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle37_5 itself has an odd suffix and, once snapped, is disabled
                            ' at that same spot, so its own name must be excluded or every snap
                            ' would be undone.
                            If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                ' Exiting here happens after trg1 may have been set, so no
                                ' calculseul window opens and the counter stays unchanged.
                                triangle37_5.Enabled = True
                                triangle37_5.Top = triangle37_2.Top
                                triangle37_5.Left = triangle37_2.Left
                                triangle37_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise window for a right-side placement: row 1 uses the target's right
        ' number with this piece's left number, row 2 the right neighbour, row 3 the neighbour
        ' below.
        If trg1 = 1 Then
            Dim calcsTriangleExtDroite As New calculseul
            ' The window is shown before its fields are filled; everything below writes straight
            ' into its controls.
            calcsTriangleExtDroite.Show()
            ' operation picks the sign: 1 adds, 2 subtracts, 3 multiplies, 4 divides; any other
            ' value leaves row 1's numbers and sign untouched.
            If operation = 1 Then
                calcsTriangleExtDroite.chiffre1.Text = chiffre2d
                calcsTriangleExtDroite.chiffre2.Text = chiffre1g
                calcsTriangleExtDroite.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first, so 3 and 8 give "8 - 3"; on
                    ' equal values the else branch runs and the result is the same.
                    If chiffre2d > chiffre1g Then
                        calcsTriangleExtDroite.chiffre1.Text = chiffre2d
                        calcsTriangleExtDroite.chiffre2.Text = chiffre1g
                    Else
                        calcsTriangleExtDroite.chiffre1.Text = chiffre1g
                        calcsTriangleExtDroite.chiffre2.Text = chiffre2d
                    End If
                    calcsTriangleExtDroite.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2;
                        ' Rnd() = 0.7 gives Int(2.4) = 2, so the piece's own number is written
                        ' first.
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcsTriangleExtDroite.chiffre1.Text = chiffre2d
                            calcsTriangleExtDroite.chiffre2.Text = chiffre1g
                        Else
                            calcsTriangleExtDroite.chiffre1.Text = chiffre1g
                            calcsTriangleExtDroite.chiffre2.Text = chiffre2d
                        End If
                        calcsTriangleExtDroite.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first order as subtraction, so 2 and 8
                            ' give "8 : 2".
                            If chiffre2d > chiffre1g Then
                                calcsTriangleExtDroite.chiffre1.Text = chiffre2d
                                calcsTriangleExtDroite.chiffre2.Text = chiffre1g
                            Else
                                calcsTriangleExtDroite.chiffre1.Text = chiffre1g
                                calcsTriangleExtDroite.chiffre2.Text = chiffre2d
                            End If
                            calcsTriangleExtDroite.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right neighbour was found; its left-side number is
            ' paired with this piece's right number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcsTriangleExtDroite.chiffre3.Text = chiffre3g
                    calcsTriangleExtDroite.chiffre4.Text = chiffre1d
                    calcsTriangleExtDroite.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcsTriangleExtDroite.chiffre3.Text = chiffre3g
                            calcsTriangleExtDroite.chiffre4.Text = chiffre1d
                        Else
                            calcsTriangleExtDroite.chiffre3.Text = chiffre1d
                            calcsTriangleExtDroite.chiffre4.Text = chiffre3g
                        End If
                        calcsTriangleExtDroite.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcsTriangleExtDroite.chiffre3.Text = chiffre3g
                                calcsTriangleExtDroite.chiffre4.Text = chiffre1d
                            Else
                                calcsTriangleExtDroite.chiffre3.Text = chiffre1d
                                calcsTriangleExtDroite.chiffre4.Text = chiffre3g
                            End If
                            calcsTriangleExtDroite.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcsTriangleExtDroite.chiffre3.Text = chiffre3g
                                    calcsTriangleExtDroite.chiffre4.Text = chiffre1d
                                Else
                                    calcsTriangleExtDroite.chiffre3.Text = chiffre1d
                                    calcsTriangleExtDroite.chiffre4.Text = chiffre3g
                                End If
                                calcsTriangleExtDroite.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If

            ' Row 3 pairs the number of the triangle below (chiffre4h) with this piece's bottom
            ' number chiffre1b, following the same four operation rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcsTriangleExtDroite.chiffre5.Text = chiffre4h
                    calcsTriangleExtDroite.chiffre6.Text = chiffre1b
                    calcsTriangleExtDroite.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcsTriangleExtDroite.chiffre5.Text = chiffre4h
                            calcsTriangleExtDroite.chiffre6.Text = chiffre1b
                        Else
                            calcsTriangleExtDroite.chiffre5.Text = chiffre1b
                            calcsTriangleExtDroite.chiffre6.Text = chiffre4h
                        End If
                        calcsTriangleExtDroite.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcsTriangleExtDroite.chiffre5.Text = chiffre4h
                                calcsTriangleExtDroite.chiffre6.Text = chiffre1b
                            Else
                                calcsTriangleExtDroite.chiffre5.Text = chiffre1b
                                calcsTriangleExtDroite.chiffre6.Text = chiffre4h
                            End If
                            calcsTriangleExtDroite.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcsTriangleExtDroite.chiffre5.Text = chiffre4h
                                    calcsTriangleExtDroite.chiffre6.Text = chiffre1b
                                Else
                                    calcsTriangleExtDroite.chiffre5.Text = chiffre1b
                                    calcsTriangleExtDroite.chiffre6.Text = chiffre4h
                                End If
                                calcsTriangleExtDroite.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables its result box, so only the
            ' touching sides ask for an answer.
            If trd1 = 0 Then
                calcsTriangleExtDroite.chiffre3.Text = "/"
                calcsTriangleExtDroite.chiffre4.Text = "/"
                calcsTriangleExtDroite.resultat2.Text = "/"
                calcsTriangleExtDroite.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcsTriangleExtDroite.chiffre5.Text = "/"
                calcsTriangleExtDroite.chiffre6.Text = "/"
                calcsTriangleExtDroite.resultat3.Text = "/"
                calcsTriangleExtDroite.resultat3.Enabled = False
            End If
            ' With only row 1 in use there is nothing to add up, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcsTriangleExtDroite.total.Text = "/"
                calcsTriangleExtDroite.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets the label nombrechiffre followed by
            ' " x"; rows blanked above get no label.
            If chiffremultiple = 1 Then
                calcsTriangleExtDroite.m1.Text = nombrechiffre & " x"
                calcsTriangleExtDroite.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcsTriangleExtDroite.m3.Text = nombrechiffre & " x"
                    calcsTriangleExtDroite.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcsTriangleExtDroite.m5.Text = nombrechiffre & " x"
                    calcsTriangleExtDroite.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Runs only when no right-side fit was made: tries the slot 30 pixels left of a placed
        ' triangle, using the target's left side (g).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same filter as the first scan: placed triangles only, above
                            ' socle1.Top minus one triangle height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is measured against ctrl.Left - 30; a target at
                                ' Left 200 and a drop at Left 162 give 162 - 170 = -8, which is
                                ' accepted.
                                If triangle37_5.Top - ctrl.Top <= 10 And triangle37_5.Top - ctrl.Top >= -10 And triangle37_5.Left - (ctrl.Left - 30) <= 10 And triangle37_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The target's left side must have code 2 or 4, and its number
                                    ' is paired later with this piece's right number chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_5.Top = ctrl.Top
                                        triangle37_5.Left = ctrl.Left - 30
                                        triangle37_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-side placement and is
                                        ' not read again in this handler.
                                        gauche = 1

                                    Else
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a neighbour exactly 30 pixels further left whose right side (d, code 3 or
            ' 4) touches this piece's left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undoes the left snap: home position and enabled
                                            ' again.
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check for a triangle exactly 53 pixels below as on the right side; its number
            ' also goes to chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_5.Top + 53 = ctrl3.Top And triangle37_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' The overlap check runs in this branch even when no left fit was found, so an enabled
            ' piece lying exactly on a placed odd-suffixed triangle is also sent home.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise window for a left-side placement: row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcsTriangleExtGauche As New calculseul
                calcsTriangleExtGauche.Show()
                ' Uses the same sign choice and the same larger-first order for subtraction and
                ' division as the right-side window.
                If operation = 1 Then
                    calcsTriangleExtGauche.chiffre1.Text = chiffre2g
                    calcsTriangleExtGauche.chiffre2.Text = chiffre1d
                    calcsTriangleExtGauche.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcsTriangleExtGauche.chiffre1.Text = chiffre2g
                            calcsTriangleExtGauche.chiffre2.Text = chiffre1d
                        Else
                            calcsTriangleExtGauche.chiffre1.Text = chiffre1d
                            calcsTriangleExtGauche.chiffre2.Text = chiffre2g
                        End If
                        calcsTriangleExtGauche.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Random operand order for multiplication, drawn the same way as
                            ' above.
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcsTriangleExtGauche.chiffre1.Text = chiffre2g
                                calcsTriangleExtGauche.chiffre2.Text = chiffre1d
                            Else
                                calcsTriangleExtGauche.chiffre1.Text = chiffre1d
                                calcsTriangleExtGauche.chiffre2.Text = chiffre2g
                            End If
                            calcsTriangleExtGauche.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcsTriangleExtGauche.chiffre1.Text = chiffre2g
                                    calcsTriangleExtGauche.chiffre2.Text = chiffre1d
                                Else
                                    calcsTriangleExtGauche.chiffre1.Text = chiffre1d
                                    calcsTriangleExtGauche.chiffre2.Text = chiffre2g
                                End If
                                calcsTriangleExtGauche.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If
                ' Row 2 holds the left neighbour's right-side number against this piece's left
                ' number.
                If trd2 = 1 Then


                    If operation = 1 Then
                        calcsTriangleExtGauche.chiffre3.Text = chiffre3d
                        calcsTriangleExtGauche.chiffre4.Text = chiffre1g
                        calcsTriangleExtGauche.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcsTriangleExtGauche.chiffre3.Text = chiffre3d
                                calcsTriangleExtGauche.chiffre4.Text = chiffre1g
                            Else
                                calcsTriangleExtGauche.chiffre3.Text = chiffre1g
                                calcsTriangleExtGauche.chiffre4.Text = chiffre3d
                            End If
                            calcsTriangleExtGauche.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2) * Rnd() + 1)
                                If mul = 1 Then
                                    calcsTriangleExtGauche.chiffre3.Text = chiffre3d
                                    calcsTriangleExtGauche.chiffre4.Text = chiffre1g
                                Else
                                    calcsTriangleExtGauche.chiffre3.Text = chiffre1g
                                    calcsTriangleExtGauche.chiffre4.Text = chiffre3d
                                End If
                                calcsTriangleExtGauche.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcsTriangleExtGauche.chiffre3.Text = chiffre3d
                                        calcsTriangleExtGauche.chiffre4.Text = chiffre1g
                                    Else
                                        calcsTriangleExtGauche.chiffre3.Text = chiffre1g
                                        calcsTriangleExtGauche.chiffre4.Text = chiffre3d
                                    End If
                                    calcsTriangleExtGauche.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If


                End If

                ' Row 3 is the triangle below, just as in the right-side window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcsTriangleExtGauche.chiffre5.Text = chiffre4h
                        calcsTriangleExtGauche.chiffre6.Text = chiffre1b
                        calcsTriangleExtGauche.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcsTriangleExtGauche.chiffre5.Text = chiffre4h
                                calcsTriangleExtGauche.chiffre6.Text = chiffre1b
                            Else
                                calcsTriangleExtGauche.chiffre5.Text = chiffre1b
                                calcsTriangleExtGauche.chiffre6.Text = chiffre4h
                            End If
                            calcsTriangleExtGauche.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2) * Rnd() + 1)
                                If mul = 1 Then
                                    calcsTriangleExtGauche.chiffre5.Text = chiffre4h
                                    calcsTriangleExtGauche.chiffre6.Text = chiffre1b
                                Else
                                    calcsTriangleExtGauche.chiffre5.Text = chiffre1b
                                    calcsTriangleExtGauche.chiffre6.Text = chiffre4h
                                End If
                                calcsTriangleExtGauche.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcsTriangleExtGauche.chiffre5.Text = chiffre4h
                                        calcsTriangleExtGauche.chiffre6.Text = chiffre1b
                                    Else
                                        calcsTriangleExtGauche.chiffre5.Text = chiffre1b
                                        calcsTriangleExtGauche.chiffre6.Text = chiffre4h
                                    End If
                                    calcsTriangleExtGauche.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour are blanked and their result boxes disabled; with both
                ' missing the total goes too.
                If trd2 = 0 Then
                    calcsTriangleExtGauche.chiffre3.Text = "/"
                    calcsTriangleExtGauche.chiffre4.Text = "/"
                    calcsTriangleExtGauche.resultat2.Text = "/"
                    calcsTriangleExtGauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcsTriangleExtGauche.chiffre5.Text = "/"
                    calcsTriangleExtGauche.chiffre6.Text = "/"
                    calcsTriangleExtGauche.resultat3.Text = "/"
                    calcsTriangleExtGauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcsTriangleExtGauche.total.Text = "/"
                    calcsTriangleExtGauche.total.Enabled = False
                End If
                ' Labels are written only on rows that hold an exercise.
                If chiffremultiple = 1 Then
                    calcsTriangleExtGauche.m1.Text = nombrechiffre & " x"
                    calcsTriangleExtGauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcsTriangleExtGauche.m3.Text = nombrechiffre & " x"
                        calcsTriangleExtGauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcsTriangleExtGauche.m5.Text = nombrechiffre & " x"
                        calcsTriangleExtGauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Last attempt, only when neither side fit worked: places the piece directly above a
        ' placed triangle, so this piece's bottom meets the target's top side (h).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Accepts a drop whose Top is within 10 pixels of ctrl.Top - 53
                                ' and whose Left is within 10 of ctrl.Left; a target at Top 300
                                ' and a drop at Top 250 give 250 - 300 + 53 = 3, which is
                                ' accepted.
                                If triangle37_5.Top - ctrl.Top + 53 <= 10 And triangle37_5.Top - ctrl.Top + 53 >= -10 And triangle37_5.Left - ctrl.Left <= 10 And triangle37_5.Left - ctrl.Left >= -10 Then
                                    ' The target's top side must have code 1 or 4; its number,
                                    ' stored in chiffre2h, is paired with this piece's bottom
                                    ' number chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps the piece exactly 53 pixels above the target so
                                        ' the neighbour checks below can use equality.
                                        triangle37_5.Top = ctrl.Top - 53
                                        triangle37_5.Left = ctrl.Left
                                        triangle37_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' Wrong colour in range: the piece goes home and the
                                        ' handler ends before any counter update.
                                        triangle37_5.Top = triangle37_2.Top
                                        triangle37_5.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the above snap, looks for a neighbour exactly 30 pixels to the left whose
            ' right side (d, code 3 or 4) touches this piece's left side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_5.Left - 30 = ctrl2.Left And triangle37_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A clash with either neighbour undoes the above
                                            ' placement and re-enables the piece.
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then looks for a neighbour exactly 30 pixels to the right whose left side (g, code 2
            ' or 4) touches this piece's right side; a fit also sets trd3 and stores chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_5.Left + 30 = ctrl3.Left And triangle37_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle37_5.Top = triangle37_2.Top
                                            triangle37_5.Left = triangle37_2.Left
                                            triangle37_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Final overlap check for this branch, with the same self-exclusion on the piece's own
            ' name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_5.Top = ctrl4.Top And triangle37_5.Left = ctrl4.Left And ctrl4.Name <> "triangle37_5" Then
                                    triangle37_5.Enabled = True
                                    triangle37_5.Top = triangle37_2.Top
                                    triangle37_5.Left = triangle37_2.Left
                                    triangle37_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise window for the above placement: row 1 pairs the target's top number
            ' chiffre2h with this piece's bottom number chiffre1b.
            If trg3 = 1 Then
                Dim calcsTriangleExtHaut As New calculseul
                calcsTriangleExtHaut.Show()
                ' Sign and operand order follow the same rules as in the other two windows.
                If operation = 1 Then
                    calcsTriangleExtHaut.chiffre1.Text = chiffre2h
                    calcsTriangleExtHaut.chiffre2.Text = chiffre1b
                    calcsTriangleExtHaut.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcsTriangleExtHaut.chiffre1.Text = chiffre2h
                            calcsTriangleExtHaut.chiffre2.Text = chiffre1b
                        Else
                            calcsTriangleExtHaut.chiffre1.Text = chiffre1b
                            calcsTriangleExtHaut.chiffre2.Text = chiffre2h
                        End If
                        calcsTriangleExtHaut.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcsTriangleExtHaut.chiffre1.Text = chiffre2h
                                calcsTriangleExtHaut.chiffre2.Text = chiffre1b
                            Else
                                calcsTriangleExtHaut.chiffre1.Text = chiffre1b
                                calcsTriangleExtHaut.chiffre2.Text = chiffre2h
                            End If
                            calcsTriangleExtHaut.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcsTriangleExtHaut.chiffre1.Text = chiffre2h
                                    calcsTriangleExtHaut.chiffre2.Text = chiffre1b
                                Else
                                    calcsTriangleExtHaut.chiffre1.Text = chiffre1b
                                    calcsTriangleExtHaut.chiffre2.Text = chiffre2h
                                End If
                                calcsTriangleExtHaut.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If
                ' Row 2 is filled from chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcsTriangleExtHaut.chiffre3.Text = chiffre3d
                        calcsTriangleExtHaut.chiffre4.Text = chiffre1g
                        calcsTriangleExtHaut.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcsTriangleExtHaut.chiffre3.Text = chiffre3d
                                calcsTriangleExtHaut.chiffre4.Text = chiffre1g
                            Else
                                calcsTriangleExtHaut.chiffre3.Text = chiffre1g
                                calcsTriangleExtHaut.chiffre4.Text = chiffre3d
                            End If
                            calcsTriangleExtHaut.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2) * Rnd() + 1)
                                If mul = 1 Then
                                    calcsTriangleExtHaut.chiffre3.Text = chiffre3d
                                    calcsTriangleExtHaut.chiffre4.Text = chiffre1g
                                Else
                                    calcsTriangleExtHaut.chiffre3.Text = chiffre1g
                                    calcsTriangleExtHaut.chiffre4.Text = chiffre3d
                                End If
                                calcsTriangleExtHaut.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcsTriangleExtHaut.chiffre3.Text = chiffre3d
                                        calcsTriangleExtHaut.chiffre4.Text = chiffre1g
                                    Else
                                        calcsTriangleExtHaut.chiffre3.Text = chiffre1g
                                        calcsTriangleExtHaut.chiffre4.Text = chiffre3d
                                    End If
                                    calcsTriangleExtHaut.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 is filled only when trh3 is 1, with the same values and rules as in the
                ' other windows.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcsTriangleExtHaut.chiffre5.Text = chiffre4h
                        calcsTriangleExtHaut.chiffre6.Text = chiffre1b
                        calcsTriangleExtHaut.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcsTriangleExtHaut.chiffre5.Text = chiffre4h
                                calcsTriangleExtHaut.chiffre6.Text = chiffre1b
                            Else
                                calcsTriangleExtHaut.chiffre5.Text = chiffre1b
                                calcsTriangleExtHaut.chiffre6.Text = chiffre4h
                            End If
                            calcsTriangleExtHaut.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2) * Rnd() + 1)
                                If mul = 1 Then
                                    calcsTriangleExtHaut.chiffre5.Text = chiffre4h
                                    calcsTriangleExtHaut.chiffre6.Text = chiffre1b
                                Else
                                    calcsTriangleExtHaut.chiffre5.Text = chiffre1b
                                    calcsTriangleExtHaut.chiffre6.Text = chiffre4h
                                End If
                                calcsTriangleExtHaut.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcsTriangleExtHaut.chiffre5.Text = chiffre4h
                                        calcsTriangleExtHaut.chiffre6.Text = chiffre1b
                                    Else
                                        calcsTriangleExtHaut.chiffre5.Text = chiffre1b
                                        calcsTriangleExtHaut.chiffre6.Text = chiffre4h
                                    End If
                                    calcsTriangleExtHaut.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If
                ' Unused rows are blanked with "/" and their result boxes disabled, and the total
                ' too when neither row 2 nor row 3 is in use.
                If trd3 = 0 Then
                    calcsTriangleExtHaut.chiffre3.Text = "/"
                    calcsTriangleExtHaut.chiffre4.Text = "/"
                    calcsTriangleExtHaut.resultat2.Text = "/"
                    calcsTriangleExtHaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcsTriangleExtHaut.chiffre5.Text = "/"
                    calcsTriangleExtHaut.chiffre6.Text = "/"
                    calcsTriangleExtHaut.resultat3.Text = "/"
                    calcsTriangleExtHaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcsTriangleExtHaut.total.Text = "/"
                    calcsTriangleExtHaut.total.Enabled = False
                End If
                ' Same labelling rule as the other windows, limited to filled rows.
                If chiffremultiple = 1 Then
                    calcsTriangleExtHaut.m1.Text = nombrechiffre & " x"
                    calcsTriangleExtHaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcsTriangleExtHaut.m3.Text = nombrechiffre & " x"
                        calcsTriangleExtHaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcsTriangleExtHaut.m5.Text = nombrechiffre & " x"
                        calcsTriangleExtHaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Each release that snapped the piece by any of the three placements adds one to
        ' compteurtriangle and shows it in compteur; releases that ended in an Exit Sub never get
        ' here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched and nothing returned early, so the piece goes back to
        ' triangle37_2's position; its Enabled state is not changed here because no snap disabled
        ' it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_5.Top = triangle37_2.Top
            triangle37_5.Left = triangle37_2.Left
        End If
    End Sub
End Class
