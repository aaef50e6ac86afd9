' Handles the release of the draggable triangle23_3 piece on the form. A right-button release
' swaps it for triangle23_4. Any other release tries three placements in turn: to the right of, to
' the left of, or above an already placed even-numbered triangle in Panel1. Each placement checks
' the touching side's colour code through couleur_triangle and reads its number through chiffrage,
' with both helpers working through shared fields such as couleur1, couleur, chiffre and
' chiffred/g/h. A placement that succeeds opens one calculseul form with up to three exercise
' rows, each pairing a touching neighbour's number with this piece's own side value under the sign
' chosen by operation. A placement that fails sends the piece back to triangle23_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each placement branch follows the same steps: find an anchor within 10 pixels of the
    ''' expected offset, test its touching side's colour code, snap onto it, then look for further
    ''' neighbours at exact offsets and for overlaps. A colour mismatch or an overlap returns the
    ''' piece and leaves the handler before the counter is touched, so only a fully accepted drop is
    ''' counted.
    ''' </summary>
    Private Sub triangle23_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_3.MouseUpEvent
        ' One calculseul form variable per branch; the branches are gated by trg1, trg2 and trg3
        ' so that a later one runs only when the earlier anchors were not found, which means at
        ' most one of these forms is created per release.
        Dim nbr, nbr2, nbr3 As calculseul
        ' The right-button swap leaves the handler, so none of the placement checks below run for
        ' triangle23_3.
        If e.button = 2 Then
            ' The swap replaces this piece on screen with triangle23_4, and BringToFront raises it
            ' in the z-order so it is not drawn under other controls in Panel1.
            triangle23_3.Visible = False
            triangle23_4.Visible = True
            triangle23_4.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown; a release with any button other than 1 or
        ' 2 goes on to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then

            _mouseDown = False

        End If
        ' The nine flags are not declared in this method, so they keep their values between drops;
        ' clearing them here stops a previous drop's result from opening a form or filling
        ' exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own sides. The rows below use chiffre1g when its left
        ' side touches a neighbour, chiffre1d when its right side does, and chiffre1b when its
        ' bottom does, pairing each with the number read from the touching side.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 8
        ' Scans the names triangle1_2 to triangle61_6 with suffixes 2, 4 and 6, which gives 183
        ' names, and compares each one against every control in Panel1; a name with no matching
        ' control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor has to be already placed, which is what Enabled = False marks,
                        ' and its top has to lie higher than socle1.Top minus one triangle height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle5_2" gives "coul5_2d". The name reaches couleur_triangle
                            ' through couleur1, and couleur is tested once the call returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance window: the piece must be within 10 pixels, both
                            ' vertically and horizontally, of the spot 30 pixels to the right of
                            ' the anchor. For example, with the anchor at Left 100 and Top 200, a
                            ' drop at Left 136 and Top 195 gives 6 and -5, so the piece snaps to
                            ' Left 130 and Top 200.
                            If triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10 And triangle23_3.Left - (ctrl.Left + 30) <= 10 And triangle23_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 or 4 on the anchor's right side accept this
                                ' piece. Any other code sends the piece back and ends the handler
                                ' without opening a form.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the side named in chiffre and returns the
                                    ' number in chiffred. It is saved in chiffre2d as the first
                                    ' operand source for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle23_3.Top = ctrl.Top
                                    triangle23_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same
                                    ' Enabled = False test that the scans use. From this point
                                    ' triangle23_3 matches its own overlap-scan name, so that scan
                                    ' has to exclude it by name.
                                    triangle23_3.Enabled = False
                                    ' trg1 unlocks the neighbour checks for this branch and the
                                    ' form; it also keeps the left and above attempts from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' The piece was not disabled yet, so only its position is
                                    ' reset to triangle23_2's.
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next
        ' Looks for a placed neighbour exactly 30 pixels to the right at the same Top. No
        ' tolerance is used because triangle23_3 has just been snapped to exact coordinates.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side, marked "g", is the side that touches
                                ' this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle23_3.Left + 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                    ' The neighbour's left side must carry colour code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the partner of chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The snap disabled the piece, so Enabled is restored
                                        ' along with its position. trg1 stays 1, but the exit
                                        ' comes before the form and the counter, so nothing is
                                        ' recorded.
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        triangle23_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed neighbour exactly 53 pixels lower at the same Left. For example, with
        ' this piece at Top 200, the neighbour must sit at Top 253. Its "h" side must carry colour
        ' code 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes the partner of chiffre1b in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        triangle23_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap scan over the odd-suffixed names triangle1_1 to triangle61_5: a placed piece at
        ' exactly the same Top and Left rejects the drop. The scan runs even when trg1 is 0, so an
        ' overlap here also stops the left and above attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle23_3 itself, which fits this pattern and
                            ' is disabled once it has snapped.
                            If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then

                                ' Returns the piece to triangle23_2's position and re-enables it
                                ' so it can be dragged again.
                                triangle23_3.Enabled = True
                                triangle23_3.Top = triangle23_2.Top
                                triangle23_3.Left = triangle23_2.Left
                                triangle23_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next

        Next

        ' Opens a new calculseul form without blocking and fills its labels after it is shown.
        ' Timer2 is switched on and valide shows "1" whenever a form opens.
        If trg1 = 1 Then
            nbr = New calculseul
            nbr.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves row 1's operands and sign as the form created them. Row 1 pairs
            ' chiffre2d with chiffre1g.
            If operation = 1 Then

                nbr.chiffre1.Text = chiffre2d
                nbr.chiffre2.Text = chiffre1g
                nbr.signe1.Text = "+"
            Else
                ' For "-" the larger value goes first. With chiffre2d 5 and chiffre1g 3 the row
                ' reads 5 - 3; with chiffre2d 2 it reads 3 - 2. Equal values fall to the Else
                ' branch, which gives the same pair either way.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        nbr.chiffre1.Text = chiffre2d
                        nbr.chiffre2.Text = chiffre1g
                    Else
                        nbr.chiffre1.Text = chiffre1g
                        nbr.chiffre2.Text = chiffre2d
                    End If

                    nbr.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 *
                        ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance, which
                        ' picks the operand order for the product at random.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nbr.chiffre1.Text = chiffre2d
                            nbr.chiffre2.Text = chiffre1g
                        Else
                            nbr.chiffre1.Text = chiffre1g
                            nbr.chiffre2.Text = chiffre2d
                        End If

                        nbr.signe1.Text = "x"
                    Else
                        ' Division also puts the larger value first. Only the order is chosen;
                        ' nothing here checks that the division comes out even.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                nbr.chiffre1.Text = chiffre2d
                                nbr.chiffre2.Text = chiffre1g
                            Else
                                nbr.chiffre1.Text = chiffre1g
                                nbr.chiffre2.Text = chiffre2d
                            End If
                            nbr.signe1.Text = ":"

                        End If
                    End If
                End If
            End If

            ' Row 2 is filled only when the right neighbour was accepted. It pairs chiffre3g with
            ' chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nbr.chiffre3.Text = chiffre3g
                    nbr.chiffre4.Text = chiffre1d
                    nbr.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            nbr.chiffre3.Text = chiffre3g
                            nbr.chiffre4.Text = chiffre1d
                        Else
                            nbr.chiffre3.Text = chiffre1d
                            nbr.chiffre4.Text = chiffre3g
                        End If
                        nbr.signe2.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                nbr.chiffre3.Text = chiffre3g
                                nbr.chiffre4.Text = chiffre1d
                            Else
                                nbr.chiffre3.Text = chiffre1d
                                nbr.chiffre4.Text = chiffre3g
                            End If
                            nbr.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    nbr.chiffre3.Text = chiffre3g
                                    nbr.chiffre4.Text = chiffre1d
                                Else
                                    nbr.chiffre3.Text = chiffre1d
                                    nbr.chiffre4.Text = chiffre3g
                                End If
                                nbr.signe2.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If

            ' Row 3 is filled only when the neighbour below was accepted. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    nbr.chiffre5.Text = chiffre4h
                    nbr.chiffre6.Text = chiffre1b
                    nbr.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nbr.chiffre5.Text = chiffre4h
                            nbr.chiffre6.Text = chiffre1b
                        Else
                            nbr.chiffre5.Text = chiffre1b
                            nbr.chiffre6.Text = chiffre4h
                        End If
                        nbr.signe3.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                nbr.chiffre5.Text = chiffre4h
                                nbr.chiffre6.Text = chiffre1b
                            Else
                                nbr.chiffre5.Text = chiffre1b
                                nbr.chiffre6.Text = chiffre4h
                            End If
                            nbr.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    nbr.chiffre5.Text = chiffre4h
                                    nbr.chiffre6.Text = chiffre1b
                                Else
                                    nbr.chiffre5.Text = chiffre1b
                                    nbr.chiffre6.Text = chiffre4h
                                End If
                                nbr.signe3.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its answer box, and the
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                nbr.chiffre3.Text = "/"
                nbr.chiffre4.Text = "/"
                nbr.resultat2.Text = "/"
                nbr.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nbr.chiffre5.Text = "/"
                nbr.chiffre6.Text = "/"
                nbr.resultat3.Text = "/"
                nbr.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, so a single
            ' exercise row leaves nothing to total.
            If trd1 = 0 And trh1 = 0 Then
                nbr.total.Text = "/"
                nbr.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operands get a prefix. For example,
            ' nombrechiffre 10 puts "10 x" in m1 and m2. m3 to m6 are written only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                nbr.m1.Text = nombrechiffre & " x"
                nbr.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nbr.m3.Text = nombrechiffre & " x"
                    nbr.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nbr.m5.Text = nombrechiffre & " x"
                    nbr.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, reached only when no anchor was found on the left: the piece goes 30
        ' pixels to the left of an even-numbered anchor and touches the anchor's "g" side. For
        ' example, with the anchor at Left 100 the target is Left 70, and a drop at Left 64 gives
        ' -6, which is inside the window.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10 And triangle23_3.Left - (ctrl.Left - 30) <= 10 And triangle23_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left side must carry colour code 2 or 4. On
                                    ' success its number goes to chiffre2g, and gauche is set to
                                    ' 1; this handler never resets gauche.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle23_3.Top = ctrl.Top
                                        triangle23_3.Left = ctrl.Left - 30
                                        triangle23_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        ' Nothing has been disabled in this branch yet, so only
                                        ' the position is reset before leaving.
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a further neighbour exactly 30 pixels to the left of the snapped piece.
            ' Its "d" side touches this piece's left side, must carry colour code 1 or 4, and
            ' supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' The snap disabled the piece, so it is re-enabled as
                                            ' it goes back; trg2 stays set, but the exit skips the
                                            ' form and the counter.
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same below-neighbour check as in the first branch, recorded in trh2 and reusing
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap scan as before. Here it runs only when trg1 is 0, and it still runs
            ' when no left anchor was found, so an overlap also stops the above attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then

                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Form for the left placement. Row 1 pairs the anchor's chiffre2g with this piece's
            ' right-side chiffre1d.
            If trg2 = 1 Then
                nbr2 = New calculseul
                nbr2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    nbr2.chiffre1.Text = chiffre2g
                    nbr2.chiffre2.Text = chiffre1d
                    nbr2.signe1.Text = "+"
                Else
                    ' As in the first form, subtraction puts the larger value first and equal
                    ' values take the Else branch.
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            nbr2.chiffre1.Text = chiffre2g
                            nbr2.chiffre2.Text = chiffre1d
                        Else
                            nbr2.chiffre1.Text = chiffre1d
                            nbr2.chiffre2.Text = chiffre2g
                        End If
                        nbr2.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            ' Random operand order for the product, with the same 1-or-2 draw as
                            ' above.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                nbr2.chiffre1.Text = chiffre2g
                                nbr2.chiffre2.Text = chiffre1d
                            Else
                                nbr2.chiffre1.Text = chiffre1d
                                nbr2.chiffre2.Text = chiffre2g
                            End If
                            nbr2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    nbr2.chiffre1.Text = chiffre2g
                                    nbr2.chiffre2.Text = chiffre1d
                                Else
                                    nbr2.chiffre1.Text = chiffre1d
                                    nbr2.chiffre2.Text = chiffre2g
                                End If
                                nbr2.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Row 2 pairs the far-left neighbour's chiffre3d with this piece's left-side
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nbr2.chiffre3.Text = chiffre3d
                        nbr2.chiffre4.Text = chiffre1g
                        nbr2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                nbr2.chiffre3.Text = chiffre3d
                                nbr2.chiffre4.Text = chiffre1g
                            Else
                                nbr2.chiffre3.Text = chiffre1g
                                nbr2.chiffre4.Text = chiffre3d
                            End If
                            nbr2.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    nbr2.chiffre3.Text = chiffre3d
                                    nbr2.chiffre4.Text = chiffre1g
                                Else
                                    nbr2.chiffre3.Text = chiffre1g
                                    nbr2.chiffre4.Text = chiffre3d
                                End If
                                nbr2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        nbr2.chiffre3.Text = chiffre3d
                                        nbr2.chiffre4.Text = chiffre1g
                                    Else
                                        nbr2.chiffre3.Text = chiffre1g
                                        nbr2.chiffre4.Text = chiffre3d
                                    End If
                                    nbr2.signe2.Text = ":"

                                End If
                            End If
                        End If
                    End If

                End If
                ' Row 3 pairs chiffre4h from the neighbour below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nbr2.chiffre5.Text = chiffre4h
                        nbr2.chiffre6.Text = chiffre1b
                        nbr2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                nbr2.chiffre5.Text = chiffre4h
                                nbr2.chiffre6.Text = chiffre1b
                            Else
                                nbr2.chiffre5.Text = chiffre1b
                                nbr2.chiffre6.Text = chiffre4h
                            End If
                            nbr2.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    nbr2.chiffre5.Text = chiffre4h
                                    nbr2.chiffre6.Text = chiffre1b
                                Else
                                    nbr2.chiffre5.Text = chiffre1b
                                    nbr2.chiffre6.Text = chiffre4h
                                End If
                                nbr2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        nbr2.chiffre5.Text = chiffre4h
                                        nbr2.chiffre6.Text = chiffre1b
                                    Else
                                        nbr2.chiffre5.Text = chiffre1b
                                        nbr2.chiffre6.Text = chiffre4h
                                    End If
                                    nbr2.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows with no neighbour are blanked and their answer boxes disabled in the same
                ' way as in the first form.
                If trd2 = 0 Then
                    nbr2.chiffre3.Text = "/"
                    nbr2.chiffre4.Text = "/"
                    nbr2.resultat2.Text = "/"
                    nbr2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nbr2.chiffre5.Text = "/"
                    nbr2.chiffre6.Text = "/"
                    nbr2.resultat3.Text = "/"
                    nbr2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nbr2.total.Text = "/"
                    nbr2.total.Enabled = False
                End If
                ' Same multiplier prefixes, tied to trd2 and trh2.
                If chiffremultiple = 1 Then
                    nbr2.m1.Text = nombrechiffre & " x"
                    nbr2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nbr2.m3.Text = nombrechiffre & " x"
                        nbr2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nbr2.m5.Text = nombrechiffre & " x"
                        nbr2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, made only when neither side anchor was found: the piece goes 53 pixels
        ' above an even-numbered anchor. For example, with the anchor at Top 300, a drop at Top
        ' 240 gives 240 - 300 + 53 = -7, which is inside the window, so the piece snaps to Top 247
        ' at the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle23_3.Top - ctrl.Top + 53 <= 10 And triangle23_3.Top - ctrl.Top + 53 >= -10 And triangle23_3.Left - ctrl.Left <= 10 And triangle23_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" side must carry colour code 3 or 4. Its
                                    ' number goes to chiffre2h, the partner of chiffre1b in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle23_3.Top = ctrl.Top - 53
                                        triangle23_3.Left = ctrl.Left
                                        triangle23_3.Enabled = False
                                        trg3 = 1

                                    Else

                                        ' Not yet disabled in this branch, so only the position is
                                        ' reset before leaving.
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a neighbour exactly 30 pixels to the left at the same Top. Its "d" side
            ' must carry colour code 1 or 4, and its number is kept in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            ' Re-enables the piece that the snap disabled and
                                            ' sends it back; the exit skips the form and the
                                            ' counter.
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a neighbour exactly 30 pixels to the right. Its "g" side must carry colour
            ' code 2 or 4, and its number is kept in chiffre3g. Both side checks set the same trd3
            ' flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_3.Left + 30 = ctrl3.Left And triangle23_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap scan, run only when neither side anchor was found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then

                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Form for the placement above an anchor. Row 1 pairs chiffre2h with this piece's
            ' bottom value chiffre1b.
            If trg3 = 1 Then

                nbr3 = New calculseul
                nbr3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    nbr3.chiffre1.Text = chiffre2h
                    nbr3.chiffre2.Text = chiffre1b
                    nbr3.signe1.Text = "+"
                Else

                    ' Subtraction puts the larger value first, as in the other forms.
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            nbr3.chiffre1.Text = chiffre2h
                            nbr3.chiffre2.Text = chiffre1b
                        Else
                            nbr3.chiffre1.Text = chiffre1b
                            nbr3.chiffre2.Text = chiffre2h
                        End If
                        nbr3.signe1.Text = "-"
                    Else
                        If operation = 3 Then


                            ' Random operand order for the product, as in the other forms.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                nbr3.chiffre1.Text = chiffre2h
                                nbr3.chiffre2.Text = chiffre1b
                            Else
                                nbr3.chiffre1.Text = chiffre1b
                                nbr3.chiffre2.Text = chiffre2h
                            End If
                            nbr3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    nbr3.chiffre1.Text = chiffre2h
                                    nbr3.chiffre2.Text = chiffre1b
                                Else
                                    nbr3.chiffre1.Text = chiffre1b
                                    nbr3.chiffre2.Text = chiffre2h
                                End If
                                nbr3.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Whenever trd3 is set, row 2 pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nbr3.chiffre3.Text = chiffre3d
                        nbr3.chiffre4.Text = chiffre1g
                        nbr3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                nbr3.chiffre3.Text = chiffre3d
                                nbr3.chiffre4.Text = chiffre1g
                            Else
                                nbr3.chiffre3.Text = chiffre1g
                                nbr3.chiffre4.Text = chiffre3d
                            End If
                            nbr3.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    nbr3.chiffre3.Text = chiffre3d
                                    nbr3.chiffre4.Text = chiffre1g
                                Else
                                    nbr3.chiffre3.Text = chiffre1g
                                    nbr3.chiffre4.Text = chiffre3d
                                End If
                                nbr3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        nbr3.chiffre3.Text = chiffre3d
                                        nbr3.chiffre4.Text = chiffre1g
                                    Else
                                        nbr3.chiffre3.Text = chiffre1g
                                        nbr3.chiffre4.Text = chiffre3d
                                    End If
                                    nbr3.signe2.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If

                ' Whenever trh3 is set, row 3 pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        nbr3.chiffre5.Text = chiffre4h
                        nbr3.chiffre6.Text = chiffre1b
                        nbr3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                nbr3.chiffre5.Text = chiffre4h
                                nbr3.chiffre6.Text = chiffre1b
                            Else
                                nbr3.chiffre5.Text = chiffre1b
                                nbr3.chiffre6.Text = chiffre4h
                            End If
                            nbr3.signe3.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    nbr3.chiffre5.Text = chiffre4h
                                    nbr3.chiffre6.Text = chiffre1b
                                Else
                                    nbr3.chiffre5.Text = chiffre1b
                                    nbr3.chiffre6.Text = chiffre4h
                                End If
                                nbr3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        nbr3.chiffre5.Text = chiffre4h
                                        nbr3.chiffre6.Text = chiffre1b
                                    Else
                                        nbr3.chiffre5.Text = chiffre1b
                                        nbr3.chiffre6.Text = chiffre4h
                                    End If
                                    nbr3.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' Blanks and disables the rows that have no neighbour, and the total box when both
                ' extra rows are missing, as in the other forms.
                If trd3 = 0 Then
                    nbr3.chiffre3.Text = "/"
                    nbr3.chiffre4.Text = "/"
                    nbr3.resultat2.Text = "/"
                    nbr3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nbr3.chiffre5.Text = "/"
                    nbr3.chiffre6.Text = "/"
                    nbr3.resultat3.Text = "/"
                    nbr3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nbr3.total.Text = "/"
                    nbr3.total.Enabled = False
                End If
                ' Same multiplier prefixes, tied to trd3 and trh3.
                If chiffremultiple = 1 Then
                    nbr3.m1.Text = nombrechiffre & " x"
                    nbr3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nbr3.m3.Text = nombrechiffre & " x"
                        nbr3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nbr3.m5.Text = nombrechiffre & " x"
                        nbr3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The shared counter goes up once per accepted placement and compteur shows the new value.
        ' Every early exit above returns before reaching this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found, so the piece returns to triangle23_2's position. It was never
        ' disabled in this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_3.Top = triangle23_2.Top

            triangle23_3.Left = triangle23_2.Left

        End If
    End Sub


End Class
