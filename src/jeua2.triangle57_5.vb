' Handles the release of the draggable piece triangle57_5 on Panel1. It tries to snap the piece
' into one of three places, in this order: to the right of a placed even-numbered piece, to the
' left of one, or above one. Each later placement runs only when no earlier one set its trg flag.
' For the matched anchor and any further touching neighbours, it checks side values through
' couleur_triangle and reads side numbers through chiffrage, then opens a calculseul form that
' shows up to three operations between those numbers and this piece's fixed numbers. Form-level
' state links the steps: the trg/trd/trh flags, the chiffre values, couleur, operation,
' chiffremultiple and compteurtriangle. A placed piece is marked by Enabled = False, and every
' scan relies on that.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle57_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_5.MouseUpEvent
        ' Button 2 hides this piece and shows triangle57_6 on top in its place. The snap checks
        ' below do not run for triangle57_5.
        If e.button = 2 Then
            triangle57_5.Visible = False
            triangle57_6.Visible = True
            triangle57_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' A button 1 release clears the drag flag _mouseDown; button values other than 1 and 2
            ' skip this line but still go through all the placement checks below.
            _mouseDown = False
        End If

        ' Every flag starts at 0 on each release. trg1, trg2 and trg3 record which placement
        ' anchored the piece, while trd* and trh* record extra neighbours found for that
        ' placement. The later blocks test these flags to decide whether to run, so this reset has
        ' to come before any scan.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the fixed numbers this piece contributes. chiffre1g is paired with a piece on
        ' its left, chiffre1d with a piece on its right, and chiffre1b with a piece above or below
        ' it when the calculseul rows are filled.
        chiffre1g = 6 : chiffre1d = 3 : chiffre1b = 1
        ' First placement: the piece is released just right of a placed even-numbered piece. Each
        ' of the 61 × 3 candidate names, triangle1_2 to triangle61_6, causes a full walk of
        ' Panel1.Controls, so this pass reads the control list 183 times.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & (a) & "_" & (b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a placed piece (Enabled = False) whose Top is above socle1.Top
                        ' minus one piece height can serve as the anchor. The neighbour scans
                        ' further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, and the
                            ' length of 12 simply takes the rest, so triangle12_4 gives the key
                            ' coul12_4d. The key is built and couleur_triangle is called for every
                            ' placed candidate, before the position test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 px either way of the spot 30 px right
                            ' of the candidate, at the same Top. Example: a candidate at Left 200,
                            ' Top 100 and a release at Left 236, Top 95 give 236 - 230 = 6 and 95
                            ' - 100 = -5, both inside ±10, so the piece snaps to Left 230, Top
                            ' 100.
                            If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left + 30) <= 10 And triangle57_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's value in couleur, read after couleur_triangle,
                                ' must be 3 or 4 for its d key. Any other value sends the piece
                                ' back to triangle57_2's position and ends the handler without
                                ' opening a form or counting.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same d key. Its
                                    ' result chiffred is copied into chiffre2d right away, before
                                    ' the other scans call chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, and the neighbour scans
                                    ' below depend on that because they use equality, not a
                                    ' tolerance.
                                    triangle57_5.Top = ctrl.Top
                                    triangle57_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' every scan here looks for. The rejection branches further
                                    ' down set Enabled back to True so the piece can be dragged
                                    ' again.
                                    triangle57_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' At this point no snap has happened yet for this candidate,
                                    ' so the piece is only moved back and stays enabled.
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor found, this scan looks for a placed even-numbered piece exactly 30 px to
        ' the right at the same Top. Example: after a snap to Left 230, Top 100, only a piece at
        ' Left 260, Top 100 matches.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_5.Left + 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                    ' That neighbour's g value must be 2 or 4. A mismatch undoes
                                    ' the snap completely: the position is reset to triangle57_2
                                    ' and Enabled is restored. trg1 is already 1 at this point,
                                    ' but Exit Sub skips every block that would use it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This scan looks for a placed even-numbered piece exactly 53 px below at the same Left.
        ' Any h value from 1 to 4 is accepted; anything else undoes the snap in the same way as
        ' the check above.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 of the form, where it is paired
                                        ' with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, which runs even when no anchor was found. If a placed odd-numbered piece
        ' (triangle1_1 to triangle61_5) sits at exactly the same Top and Left, the piece goes back
        ' to triangle57_2's position and is re-enabled. Because this runs before the form is
        ' created, an overlapping drop opens no form and is not counted.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle57_5 from matching itself, since after a
                            ' snap it is disabled and sits at its own coordinates.
                            If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then
                                triangle57_5.Enabled = True
                                triangle57_5.Top = triangle57_2.Top
                                triangle57_5.Left = triangle57_2.Left
                                triangle57_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form opens for a successful first placement, with up to three rows. Row
        ' 1 is always filled, and rows 2 and 3 depend on trd1 and trh1. Show is called before the
        ' labels are written, so the form is already visible while they are filled.
        If trg1 = 1 Then
            Dim calcseul1 As calculseul = New calculseul()
            calcseul1.Show()

            ' Row 1 pairs the left anchor's number chiffre2d with this piece's chiffre1g. For
            ' addition the anchor's number always comes first.
            If operation = 1 Then
                calcseul1.chiffre1.Text = chiffre2d
                calcseul1.chiffre2.Text = chiffre1g
                calcseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so 4 and 6 show as 6 - 4 rather than 4
                ' - 6. With equal numbers the Else branch puts chiffre1g first, which shows the
                ' same value.
                If chiffre2d > chiffre1g Then
                    calcseul1.chiffre1.Text = chiffre2d
                    calcseul1.chiffre2.Text = chiffre1g
                Else
                    calcseul1.chiffre1.Text = chiffre1g
                    calcseul1.chiffre2.Text = chiffre2d
                End If
                calcseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. A result of 1 keeps the anchor's number first, and 2 swaps the operands.
                ' Randomize with no argument reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcseul1.chiffre1.Text = chiffre2d
                    calcseul1.chiffre2.Text = chiffre1g
                Else
                    calcseul1.chiffre1.Text = chiffre1g
                    calcseul1.chiffre2.Text = chiffre2d
                End If
                calcseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calcseul1.chiffre1.Text = chiffre2d
                    calcseul1.chiffre2.Text = chiffre1g
                Else
                    calcseul1.chiffre1.Text = chiffre1g
                    calcseul1.chiffre2.Text = chiffre2d
                End If
                calcseul1.signe1.Text = ":"
            End If

            ' Row 2 repeats the same four operation cases with chiffre3g against chiffre1d. It is
            ' left untouched here when trd1 is 0 and blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcseul1.chiffre3.Text = chiffre3g
                    calcseul1.chiffre4.Text = chiffre1d
                    calcseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcseul1.chiffre3.Text = chiffre3g
                        calcseul1.chiffre4.Text = chiffre1d
                    Else
                        calcseul1.chiffre3.Text = chiffre1d
                        calcseul1.chiffre4.Text = chiffre3g
                    End If
                    calcseul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul1.chiffre3.Text = chiffre3g
                        calcseul1.chiffre4.Text = chiffre1d
                    Else
                        calcseul1.chiffre3.Text = chiffre1d
                        calcseul1.chiffre4.Text = chiffre3g
                    End If
                    calcseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calcseul1.chiffre3.Text = chiffre3g
                        calcseul1.chiffre4.Text = chiffre1d
                    Else
                        calcseul1.chiffre3.Text = chiffre1d
                        calcseul1.chiffre4.Text = chiffre3g
                    End If
                    calcseul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 applies the same rules to chiffre4h against chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcseul1.chiffre5.Text = chiffre4h
                    calcseul1.chiffre6.Text = chiffre1b
                    calcseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcseul1.chiffre5.Text = chiffre4h
                        calcseul1.chiffre6.Text = chiffre1b
                    Else
                        calcseul1.chiffre5.Text = chiffre1b
                        calcseul1.chiffre6.Text = chiffre4h
                    End If
                    calcseul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul1.chiffre5.Text = chiffre4h
                        calcseul1.chiffre6.Text = chiffre1b
                    Else
                        calcseul1.chiffre5.Text = chiffre1b
                        calcseul1.chiffre6.Text = chiffre4h
                    End If
                    calcseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calcseul1.chiffre5.Text = chiffre4h
                        calcseul1.chiffre6.Text = chiffre1b
                    Else
                        calcseul1.chiffre5.Text = chiffre1b
                        calcseul1.chiffre6.Text = chiffre4h
                    End If
                    calcseul1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its result box. The
            ' result box is then disabled, so it takes no input.
            If trd1 = 0 Then
                calcseul1.chiffre3.Text = "/"
                calcseul1.chiffre4.Text = "/"
                calcseul1.resultat2.Text = "/"
                calcseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcseul1.chiffre5.Text = "/"
                calcseul1.chiffre6.Text = "/"
                calcseul1.resultat3.Text = "/"
                calcseul1.resultat3.Enabled = False
            End If
            ' The total box stays usable only when at least one of rows 2 and 3 is filled. With
            ' row 1 alone it shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcseul1.total.Text = "/"
                calcseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operand labels of each filled row get nombrechiffre
            ' followed by " x". Labels m3 to m6 are written only for rows whose flag is set.
            If chiffremultiple = 1 Then
                calcseul1.m1.Text = nombrechiffre & " x"
                calcseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcseul1.m3.Text = nombrechiffre & " x"
                    calcseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcseul1.m5.Text = nombrechiffre & " x"
                    calcseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '******************************************************************************************************
        '**********************************   Center left  ****************************************************
        '******************************************************************************************************
        If trg1 = 0 Then
            ' Second placement, tried only when the first found no anchor: the piece is released
            ' just left of a placed even-numbered piece, within ±10 px of the spot 30 px left of
            ' it. Example: a candidate at Left 200 gives a target Left of 170, and a release at
            ' Left 162 gives 162 - 170 = -8, inside the window.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate is on this piece's right, so its g key is used
                                ' here, and couleur must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left - 30) <= 10 And triangle57_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_5.Top = ctrl.Top
                                        triangle57_5.Left = ctrl.Left - 30
                                        triangle57_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour on the far side: a placed even-numbered piece exactly 30 px to the left of
            ' the snapped piece, whose d value must be 3 or 4. A mismatch restores the position
            ' and Enabled and ends the handler.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Vertical neighbour exactly 53 px below, accepting h values 1 to 4, the same as in
            ' the first placement.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as after the first placement. It runs whenever the first
            ' placement found nothing, even if this placement also failed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then

                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second placement. Row 1 pairs the right anchor's chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with
            ' chiffre1b. Each operation uses the same operand-order rules as the first form.
            If trg2 = 1 Then
                Dim calcseul2 As calculseul = New calculseul()
                calcseul2.Show()

                If operation = 1 Then
                    calcseul2.chiffre1.Text = chiffre2g
                    calcseul2.chiffre2.Text = chiffre1d
                    calcseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcseul2.chiffre1.Text = chiffre2g
                        calcseul2.chiffre2.Text = chiffre1d
                    Else
                        calcseul2.chiffre1.Text = chiffre1d
                        calcseul2.chiffre2.Text = chiffre2g
                    End If
                    calcseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul2.chiffre1.Text = chiffre2g
                        calcseul2.chiffre2.Text = chiffre1d
                    Else
                        calcseul2.chiffre1.Text = chiffre1d
                        calcseul2.chiffre2.Text = chiffre2g
                    End If

                    calcseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcseul2.chiffre1.Text = chiffre2g
                        calcseul2.chiffre2.Text = chiffre1d
                    Else
                        calcseul2.chiffre1.Text = chiffre1d
                        calcseul2.chiffre2.Text = chiffre2g
                    End If
                    calcseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcseul2.chiffre3.Text = chiffre3d
                        calcseul2.chiffre4.Text = chiffre1g
                        calcseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul2.chiffre3.Text = chiffre3d
                            calcseul2.chiffre4.Text = chiffre1g
                        Else
                            calcseul2.chiffre3.Text = chiffre1g
                            calcseul2.chiffre4.Text = chiffre3d
                        End If
                        calcseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul2.chiffre3.Text = chiffre3d
                            calcseul2.chiffre4.Text = chiffre1g
                        Else
                            calcseul2.chiffre3.Text = chiffre1g
                            calcseul2.chiffre4.Text = chiffre3d
                        End If

                        calcseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul2.chiffre3.Text = chiffre3d
                            calcseul2.chiffre4.Text = chiffre1g
                        Else
                            calcseul2.chiffre3.Text = chiffre1g
                            calcseul2.chiffre4.Text = chiffre3d
                        End If
                        calcseul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcseul2.chiffre5.Text = chiffre4h
                        calcseul2.chiffre6.Text = chiffre1b
                        calcseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul2.chiffre5.Text = chiffre4h
                            calcseul2.chiffre6.Text = chiffre1b
                        Else
                            calcseul2.chiffre5.Text = chiffre1b
                            calcseul2.chiffre6.Text = chiffre4h
                        End If
                        calcseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul2.chiffre5.Text = chiffre4h
                            calcseul2.chiffre6.Text = chiffre1b
                        Else
                            calcseul2.chiffre5.Text = chiffre1b
                            calcseul2.chiffre6.Text = chiffre4h
                        End If

                        calcseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcseul2.chiffre5.Text = chiffre4h
                            calcseul2.chiffre6.Text = chiffre1b
                        Else
                            calcseul2.chiffre5.Text = chiffre1b
                            calcseul2.chiffre6.Text = chiffre4h
                        End If
                        calcseul2.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows and the total are blanked and disabled by the same rules as the
                ' first form.
                If trd2 = 0 Then
                    calcseul2.chiffre3.Text = "/"
                    calcseul2.chiffre4.Text = "/"
                    calcseul2.resultat2.Text = "/"
                    calcseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcseul2.chiffre5.Text = "/"
                    calcseul2.chiffre6.Text = "/"
                    calcseul2.resultat3.Text = "/"
                    calcseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcseul2.total.Text = "/"
                    calcseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcseul2.m1.Text = nombrechiffre & " x"
                    calcseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcseul2.m3.Text = nombrechiffre & " x"
                        calcseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcseul2.m5.Text = nombrechiffre & " x"
                        calcseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '******************************************************************************************************
        '**********************************   Bas center  ****************************************************
        '******************************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement matched: the piece sits
            ' above a placed even-numbered piece. The test allows ±10 px around Top = candidate
            ' Top - 53, at the same Left. Example: a candidate at Top 300 gives a target Top of
            ' 247, and a release at Top 255 gives 255 - 300 + 53 = 8, inside the window.
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_5.Top - ctrl.Top + 53 <= 10 And triangle57_5.Top - ctrl.Top + 53 >= -10 And triangle57_5.Left - ctrl.Left <= 10 And triangle57_5.Left - ctrl.Left >= -10 Then
                                    ' Any h value from 1 to 4 passes. Other values send the piece
                                    ' back to triangle57_2's position and end the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The snap writes exact coordinates 53 px above the
                                        ' anchor, so the 30 px side tests below can use equality.
                                        triangle57_5.Top = ctrl.Top - 53
                                        triangle57_5.Left = ctrl.Left
                                        triangle57_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for the third placement: a piece exactly 30 px left with a d value
            ' of 3 or 4, and in the next block one exactly 30 px right with a g value of 2 or 4.
            ' Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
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
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_5.Left + 30 = ctrl3.Left And triangle57_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard repeats here, after the third placement's scans and before its
            ' form is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And ctrl4.Name <> "triangle57_5" Then

                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third placement. Row 1 pairs the number of the anchor below, chiffre2h,
            ' with this piece's chiffre1b, using the same operand-order rules.
            If trg3 = 1 Then
                Dim calcseul3 As calculseul = New calculseul()
                calcseul3.Show()

                If operation = 1 Then
                    calcseul3.chiffre1.Text = chiffre2h
                    calcseul3.chiffre2.Text = chiffre1b
                    calcseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcseul3.chiffre1.Text = chiffre2h
                        calcseul3.chiffre2.Text = chiffre1b
                    Else
                        calcseul3.chiffre1.Text = chiffre1b
                        calcseul3.chiffre2.Text = chiffre2h
                    End If
                    calcseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcseul3.chiffre1.Text = chiffre2h
                        calcseul3.chiffre2.Text = chiffre1b
                    Else
                        calcseul3.chiffre1.Text = chiffre1b
                        calcseul3.chiffre2.Text = chiffre2h
                    End If

                    calcseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcseul3.chiffre1.Text = chiffre2h
                        calcseul3.chiffre2.Text = chiffre1b
                    Else
                        calcseul3.chiffre1.Text = chiffre1b
                        calcseul3.chiffre2.Text = chiffre2h
                    End If
                    calcseul3.signe1.Text = ":"
                End If

                ' Row 2 is filled with chiffre3d against chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcseul3.chiffre3.Text = chiffre3d
                        calcseul3.chiffre4.Text = chiffre1g
                        calcseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul3.chiffre3.Text = chiffre3d
                            calcseul3.chiffre4.Text = chiffre1g
                        Else
                            calcseul3.chiffre3.Text = chiffre1g
                            calcseul3.chiffre4.Text = chiffre3d
                        End If
                        calcseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul3.chiffre3.Text = chiffre3d
                            calcseul3.chiffre4.Text = chiffre1g
                        Else
                            calcseul3.chiffre3.Text = chiffre1g
                            calcseul3.chiffre4.Text = chiffre3d
                        End If

                        calcseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul3.chiffre3.Text = chiffre3d
                            calcseul3.chiffre4.Text = chiffre1g
                        Else
                            calcseul3.chiffre3.Text = chiffre1g
                            calcseul3.chiffre4.Text = chiffre3d
                        End If
                        calcseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcseul3.chiffre5.Text = chiffre4h
                        calcseul3.chiffre6.Text = chiffre1b
                        calcseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul3.chiffre5.Text = chiffre4h
                            calcseul3.chiffre6.Text = chiffre1b
                        Else
                            calcseul3.chiffre5.Text = chiffre1b
                            calcseul3.chiffre6.Text = chiffre4h
                        End If
                        calcseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcseul3.chiffre5.Text = chiffre4h
                            calcseul3.chiffre6.Text = chiffre1b
                        Else
                            calcseul3.chiffre5.Text = chiffre1b
                            calcseul3.chiffre6.Text = chiffre4h
                        End If

                        calcseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcseul3.chiffre5.Text = chiffre4h
                            calcseul3.chiffre6.Text = chiffre1b
                        Else
                            calcseul3.chiffre5.Text = chiffre1b
                            calcseul3.chiffre6.Text = chiffre4h
                        End If
                        calcseul3.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows and the total are blanked and disabled by the same rules as the
                ' other two forms.
                If trd3 = 0 Then
                    calcseul3.chiffre3.Text = "/"
                    calcseul3.chiffre4.Text = "/"
                    calcseul3.resultat2.Text = "/"
                    calcseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcseul3.chiffre5.Text = "/"
                    calcseul3.chiffre6.Text = "/"
                    calcseul3.resultat3.Text = "/"
                    calcseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcseul3.total.Text = "/"
                    calcseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcseul3.m1.Text = nombrechiffre & " x"
                    calcseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcseul3.m3.Text = nombrechiffre & " x"
                        calcseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcseul3.m5.Text = nombrechiffre & " x"
                        calcseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each release that reaches this point with any placement snapped adds one to
        ' compteurtriangle and shows it in compteur. The rejection paths above leave by Exit Sub
        ' and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched, so the piece returns to triangle57_2's position. It needs no
        ' re-enabling, because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_5.Top = triangle57_2.Top
            triangle57_5.Left = triangle57_2.Left
        End If
    End Sub
End Class
