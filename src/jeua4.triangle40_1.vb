' Handles a mouse release on triangle40_1. A right-button release swaps it for triangle40_2. Any
' other release tests the piece against the disabled pieces in Panel1, then either snaps it into
' place or sends it back to triangle40_2's position. Placement is tried in a fixed order: right of
' an anchor, then left of it, then above it, and each later try runs only when no earlier one
' matched. After a snap, the handler checks neighbours on other sides, undoes the move if an
' odd-numbered piece already occupies the cell, and opens a calculseul form with one operand row
' per matched side. Flags, colour codes and digit values are shared fields passed between this
' handler, couleur_triangle and chiffrage, so each value must be set before its call and read
' after it.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every button release on triangle40_1. e.button is compared with 2 for the right
    ''' button and 1 for the left. Any other value skips both tests and goes straight to the
    ''' placement logic.
    ''' </summary>
    Private Sub triangle40_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_1.MouseUpEvent

        ' A right-button release swaps the visible piece to triangle40_2. The placement logic below
        ' does not run after a right release.
        If e.button = 2 Then
            triangle40_1.Visible = False
            triangle40_2.Visible = True
            triangle40_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any other non-right button leaves
        ' the flag as it was but still runs the placement code below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each placement branch owns one form, and at most one is ever created per release. form2
        ' is built only when trg1 stayed 0, and form3 only when trg1 and trg2 both stayed 0.
        Dim form As calculseul
        Dim form2 As calculseul
        Dim form3 As calculseul

        ' These flags are not declared in this method, so they are cleared on every release.
        ' Without this, a match from an earlier release would open a form or raise the counter
        ' again. trg1, trg2 and trg3 record the anchor match of the first, second and third
        ' branch. The trd and trh flags record the extra neighbours found after that match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values become the second operand of each form row. A neighbour's d code is
        ' paired with chiffre1g, a g code with chiffre1d, and an h code with chiffre1b, in every
        ' branch.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1b = 8

        ' First branch, placing the piece to the right of an anchor. It builds the names
        ' triangle1_2 through triangle61_6 (even suffixes only) and walks every control in Panel1
        ' for each name. That is 183 names times the control count on each release.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. Only placed controls whose
                        ' Top is above socle1.Top minus triangle1_1's height can serve as anchors
                        ' here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d". Twelve characters covers every name built by these
                            ' loops.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before couleur_triangle() runs and couleur is
                            ' tested right after it. Keep this set, call, read order in every scan
                            ' below.
                            couleur_triangle()

                            ' Allows a tolerance of 10 on each axis around the spot 30 to the
                            ' right of the anchor. Example: anchor at Top 100, Left 210 and
                            ' triangle40_1 dropped at Top 105, Left 245 give differences of 5 and
                            ' 5, so the piece snaps to Top 100, Left 240.
                            If triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left + 30) <= 10 And triangle40_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d colour code must be 1 or 4 for this side. Any
                                ' other code sends triangle40_1 back to triangle40_2's position
                                ' and ends the handler, with no form and no counter change.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is assigned just before chiffrage() and chiffred is
                                    ' copied just after. chiffre2d becomes the first operand of
                                    ' row one on the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle40_1.Top = ctrl.Top
                                    triangle40_1.Left = ctrl.Left + 30
                                    ' Disabling the moved piece marks it as placed. The neighbour
                                    ' and overlap scans that follow rely on this, which is why a
                                    ' rejection further on sets Enabled back to True.
                                    triangle40_1.Enabled = False
                                    ' The scan keeps going after a match. If two anchors are
                                    ' within range, the last one scanned decides the final
                                    ' position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' triangle40_2's position is the return spot for every
                                    ' rejected drop in this handler.
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ' Next pour 'Control
            Next
        Next
        ' Right-hand neighbour of the snapped piece: a placed control exactly 30 further right on
        ' the same Top. Exact equality works because the snap copied Top and Left from the anchor.
        ' A piece at Left 240 matches a neighbour at Left 270.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour is read through its g colour code, the side facing
                                ' triangle40_1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle40_1.Left + 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then

                                    ' The neighbour's g code must be 3 or 4. Otherwise the snap is
                                    ' undone: the piece goes back, is enabled again, and the
                                    ' handler ends before any form opens.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second form row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
        End If
        ' Lower neighbour: a placed control 53 below on the same Left. Example: triangle40_1 at
        ' Top 100, Left 240 matches a control at Top 153, Left 240.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then

                                    ' The lower neighbour's h code must be 2 or 4. A mismatch
                                    ' undoes the snap the same way as the right-neighbour check.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third form row, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
        End If

        ' Overlap check over the odd suffixes 1, 3 and 5. If a placed odd-numbered control sits
        ' exactly where triangle40_1 now is, the drop is cancelled. This runs even when no anchor
        ' matched, so an exact overlap at the raw drop position also ends the handler before the
        ' other branches are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle40_1 has an odd suffix and has just been disabled at this
                            ' very position, so it would always match itself. The name test
                            ' excludes it.
                            If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                ' Returns the piece to triangle40_2's spot, re-enabled, and exits
                                ' before any form is shown or the counter changes.
                                triangle40_1.Enabled = True
                                triangle40_1.Top = triangle40_2.Top
                                triangle40_1.Left = triangle40_2.Left
                                triangle40_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ' Next pour 'Control
            Next
        Next

        ' Opens a calculseul form for the first branch. Row one always pairs the anchor's d digit
        ' with chiffre1g. Rows two and three are filled only for the neighbours that were found.
        If trg1 = 1 Then
            form = New calculseul()
            form.Show()

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's operand and sign boxes as the form created them.
            If operation = 1 Then
                form.chiffre1.Text = chiffre2d
                form.chiffre2.Text = chiffre1g
                form.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. Example: chiffre2d 3 and
                ' chiffre1g 8 show as 8 - 3. When neither is greater, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. Example: Rnd 0.7 gives 2.4, then 2, so chiffre1g is
                ' shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = ":"
            End If
            ' Row two uses the right neighbour's g digit against chiffre1d, with the same sign and
            ' ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    form.chiffre3.Text = chiffre3g
                    form.chiffre4.Text = chiffre1d
                    form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = ":"
                End If
            End If
            ' Row three uses the lower neighbour's h digit against chiffre1b, again with the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    form.chiffre5.Text = chiffre4h
                    form.chiffre6.Text = chiffre1b
                    form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = ":"
                End If
            End If

            ' A side with no neighbour shows "/" in its operand and result boxes. The result box
            ' is disabled so nothing can be entered for that row.
            If trd1 = 0 Then
                form.chiffre3.Text = "/"
                form.chiffre4.Text = "/"
                form.resultat2.Text = "/"
                form.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                form.chiffre5.Text = "/"
                form.chiffre6.Text = "/"
                form.resultat3.Text = "/"
                form.resultat3.Enabled = False
            End If

            ' With only row one filled, the total box is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                form.total.Text = "/"
                form.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels untouched.
            If chiffremultiple = 1 Then
                form.m1.Text = nombrechiffre & " x"
                form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form.m3.Text = nombrechiffre & " x"
                    form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form.m5.Text = nombrechiffre & " x"
                    form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second branch, run only when the first branch found no anchor: it tries placing the
        ' piece 30 to the left of an anchor. Example: anchor at Top 100, Left 210 and a drop at
        ' Top 96, Left 185 give differences of -4 and 5, so the piece snaps to Top 100, Left 180.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This branch reads the anchor's g colour code, the side facing a
                                ' piece placed to its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left - 30) <= 10 And triangle40_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g code must be 3 or 4. Otherwise the piece
                                    ' returns home and the handler ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_1.Top = ctrl.Top
                                        triangle40_1.Left = ctrl.Left - 30
                                        triangle40_1.Enabled = False
                                        trg2 = 1
                                        ' Only this branch sets gauche, and nothing in this
                                        ' handler sets it back.
                                        gauche = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
            ' Left-hand neighbour of the snapped piece: a placed control exactly 30 further left
            ' on the same Top, read through its d code.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then

                                        ' The neighbour's d code must be 1 or 4. A mismatch undoes
                                        ' the snap, re-enables the piece and exits.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row two of form2, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ' Next pour 'Control
                    Next
                Next
            End If
            ' Lower neighbour for this branch, with the same 53 offset and the 2-or-4 h-code rule
            ' as in the first branch. The result goes to chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ' Next pour 'Control
                    Next
                Next
            End If

            ' Same overlap check as in the first branch. It runs even when this branch found no
            ' anchor, so an exact overlap still sends the piece home before the third branch is
            ' tried.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
            ' Fills form2 the same way as form. Here row one pairs the anchor's g digit,
            ' chiffre2g, with chiffre1d.
            If trg2 = 1 Then
                form2 = New calculseul()
                form2.Show()

                If operation = 1 Then
                    form2.chiffre1.Text = chiffre2g
                    form2.chiffre2.Text = chiffre1d
                    form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's d digit with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre3.Text = chiffre3d
                        form2.chiffre4.Text = chiffre1g
                        form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs chiffre4h with chiffre1b, as in the first branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                        form2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = ":"
                    End If
                End If

                ' Sides without a neighbour are blanked with "/" and their result boxes disabled,
                ' as for form.
                If trd2 = 0 Then
                    form2.chiffre3.Text = "/"
                    form2.chiffre4.Text = "/"
                    form2.resultat2.Text = "/"
                    form2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    form2.chiffre5.Text = "/"
                    form2.chiffre6.Text = "/"
                    form2.resultat3.Text = "/"
                    form2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    form2.total.Text = "/"
                    form2.total.Enabled = False
                End If
                ' Adds the nombrechiffre labels to each filled row when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    form2.m1.Text = nombrechiffre & " x"
                    form2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form2.m3.Text = nombrechiffre & " x"
                        form2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form2.m5.Text = nombrechiffre & " x"
                        form2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third branch, run only when neither side placement matched: it tries placing the piece
        ' 53 above an anchor. Example: anchor at Top 300, Left 120 and a drop at Top 250, Left 125
        ' give 250 - 300 + 53 = 3 and a Left difference of 5, so the piece snaps to Top 247, Left
        ' 120.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This branch reads the anchor's h colour code.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle40_1.Top - ctrl.Top + 53 <= 10 And triangle40_1.Top - ctrl.Top + 53 >= -10 And triangle40_1.Left - ctrl.Left <= 10 And triangle40_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h code must be 2 or 4. Otherwise the piece
                                    ' returns home and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row one's first operand on form3,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle40_1.Top = ctrl.Top - 53
                                        triangle40_1.Left = ctrl.Left
                                        triangle40_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
            ' Left-hand neighbour 30 to the left on the same Top, checked through its d code with
            ' the 1-or-4 rule.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ' Next pour 'Control
                    Next
                Next
            End If
            ' Right-hand neighbour 30 to the right on the same Top, checked through its g code
            ' with the 3-or-4 rule. A mismatch undoes the snap and exits.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle40_1.Left + 30 = ctrl3.Left And triangle40_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ' Next pour 'Control
                    Next
                Next
            End If

            ' Final overlap check. An exact overlap with a placed odd-numbered control sends the
            ' piece home even when no branch matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1" Then

                                    triangle40_1.Enabled = True
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ' Next pour 'Control
                Next
            Next
            ' Fills form3 with row one from chiffre2h and chiffre1b. Rows two and three follow the
            ' trd3 and trh3 flags.
            If trg3 = 1 Then
                form3 = New calculseul()
                form3.Show()

                If operation = 1 Then
                    form3.chiffre1.Text = chiffre2h
                    form3.chiffre2.Text = chiffre1b
                    form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = ":"
                End If
                ' Row two pairs chiffre3d with chiffre1g under the usual sign and ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre3.Text = chiffre3d
                        form3.chiffre4.Text = chiffre1g
                        form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre5.Text = chiffre4h
                        form3.chiffre6.Text = chiffre1b
                        form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = ":"
                    End If
                End If

                ' Unmatched sides on form3 get "/" and disabled result boxes. The total is
                ' disabled only when both are unmatched.
                If trd3 = 0 Then
                    form3.chiffre3.Text = "/"
                    form3.chiffre4.Text = "/"
                    form3.resultat2.Text = "/"
                    form3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    form3.chiffre5.Text = "/"
                    form3.chiffre6.Text = "/"
                    form3.resultat3.Text = "/"
                    form3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    form3.total.Text = "/"
                    form3.total.Enabled = False
                End If
                ' Adds the nombrechiffre labels to the filled rows when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    form3.m1.Text = nombrechiffre & " x"
                    form3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form3.m3.Text = nombrechiffre & " x"
                        form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form3.m5.Text = nombrechiffre & " x"
                        form3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Counts successful placements once per release, however many neighbours matched. The
        ' shown total in compteur is updated at the same time.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Reached with all three anchor flags at 0, meaning no branch placed the piece. It returns
        ' to triangle40_2's position, no form is opened and the counter stays the same.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_1.Top = triangle40_2.Top
            triangle40_1.Left = triangle40_2.Left
        End If

    End Sub


End Class
