' Handles the release of the piece triangle45_3. A right-button release swaps it for triangle45_4;
' any other button tries to snap it next to a triangle that is already placed. On a snap it opens
' a new calculseul form filled with up to three arithmetic rows. Placement is tried in a fixed
' order: to the right of a placed piece, then to its left, then on top of it. Each attempt runs
' the same chain: a tolerance match, a colour check through couleur_triangle, a number lookup
' through chiffrage, exact-position probes for two more neighbours, an overlap guard, and then the
' form. The helpers exchange data only through shared class fields (couleur1/couleur, chiffre plus
' chiffred/chiffreg/chiffreh), so each key must be set right before its call and the result read
' right after it.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing here tests _mouseDown before acting, so every button release over triangle45_3 goes
    ''' through the placement logic below.
    ''' </summary>
    Private Sub triangle45_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_3.MouseUpEvent
        ' In the VB6-style button values this event carries, 2 is the right button. The piece is
        ' swapped for triangle45_4 instead of being placed. BringToFront keeps the new piece above
        ' the other Panel1 controls.
        If e.button = 2 Then
            triangle45_3.Visible = False
            triangle45_4.Visible = True
            triangle45_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release (value 1) clears _mouseDown; placement still runs for other
        ' non-right buttons.
        If e.button = 1 Then
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These operands are reset to fixed constants on every release. So in each row built
        ' below, the value paired with a neighbour's number is 2 (chiffre1g, chiffre1d) or 8
        ' (chiffre1b).
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8
        ' First attempt: scan names triangle1_2 through triangle61_6 with even suffixes only.
        ' triangle45_3 has an odd suffix, so it is never compared with itself here. A candidate
        ' must be disabled, and its Top must be less than socle1.Top minus one triangle1_1 height.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & (a) & "_" & (b)
                ' Each generated name is found by walking all of Panel1.Controls, so one scan
                ' costs 183 names (61 × 3) times the control count.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix. For
                            ' example, "triangle12_4" yields "12_4", so couleur1 becomes
                            ' "coul12_4d". The code then reads couleur right after
                            ' couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance test: the piece must be within 10 of ctrl.Top and within
                            ' 10 of ctrl.Left + 30. Example: with ctrl at Left 100, Top 200, a
                            ' drop at Left 135, Top 195 gives differences 5 and -5, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= -10 And triangle45_3.Left - (ctrl.Left + 30) <= 10 And triangle45_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 1 and 4 accept the match. Any other code sends the
                                ' piece back to triangle45_2's position and exits before any form
                                ' is created.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre carries the key into chiffrage, and the result is
                                    ' read back from chiffred; this is the same shared-field
                                    ' handoff as couleur1/couleur.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies exact coordinates from ctrl. That is why the
                                    ' neighbour probes further down can use plain equality instead
                                    ' of a tolerance.
                                    triangle45_3.Top = ctrl.Top
                                    triangle45_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The rejection
                                    ' branches in the later stages set Enabled back to True when
                                    ' they undo the drop.
                                    triangle45_3.Enabled = False
                                    ' The scan does not stop after a snap. Another candidate
                                    ' within tolerance of the new position is still evaluated and
                                    ' can move the piece again or reject it.
                                    trg1 = 1
                                Else
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second stage of attempt one: look for a disabled piece whose Left is exactly 30 more at
        ' the same Top. Its g key is checked, and codes 1 through 4 are accepted.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' A code outside 1–4 undoes the snap: the piece returns to
                                ' triangle45_2's position, is re-enabled, and the routine exits.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle45_3.Left + 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of row two
                                        ' (chiffre3/chiffre4) when trd1 is set.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third stage: a disabled piece exactly 53 below at the same Left. Its h key must give 2
        ' or 4, and its number goes to chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: scans odd-suffixed names, skipping triangle45_3 itself. If any disabled
        ' one sits at exactly the piece's current position, the drop is undone and the routine
        ' exits. It runs even when nothing snapped, and it runs before the form and the counter,
        ' so neither happens on an overlap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_3" Then
                                triangle45_3.Enabled = True
                                triangle45_3.Top = triangle45_2.Top
                                triangle45_3.Left = triangle45_2.Left
                                triangle45_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful first-attempt snap reaches this form. A new calculseul is created and
        ' shown before its fields are filled. Timer2 is enabled and valide.Text set to "1" on
        ' every path that opens a form.
        If trg1 = 1 Then
            Dim calculstyle As New calculseul
            calculstyle.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign written to signe1 and how each operand pair is ordered.
            If operation = 1 Then
                calculstyle.chiffre1.Text = chiffre2d
                calculstyle.chiffre2.Text = chiffre1g
                calculstyle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger operand goes first. On a tie the else branch puts
                ' chiffre1g first, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculstyle.chiffre1.Text = chiffre2d
                    calculstyle.chiffre2.Text = chiffre1g
                Else
                    calculstyle.chiffre1.Text = chiffre1g
                    calculstyle.chiffre2.Text = chiffre2d
                End If
                calculstyle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.3 gives
                ' Int(1.6) = 1, and Rnd 0.7 gives Int(2.4) = 2. Randomize reseeds before each
                ' draw.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculstyle.chiffre1.Text = chiffre2d
                    calculstyle.chiffre2.Text = chiffre1g
                Else
                    calculstyle.chiffre1.Text = chiffre1g
                    calculstyle.chiffre2.Text = chiffre2d
                End If
                calculstyle.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with the ":" sign.
                If chiffre2d > chiffre1g Then
                    calculstyle.chiffre1.Text = chiffre2d
                    calculstyle.chiffre2.Text = chiffre1g
                Else
                    calculstyle.chiffre1.Text = chiffre1g
                    calculstyle.chiffre2.Text = chiffre2d
                End If
                calculstyle.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculstyle.chiffre3.Text = chiffre3g
                    calculstyle.chiffre4.Text = chiffre1d
                    calculstyle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculstyle.chiffre3.Text = chiffre3g
                        calculstyle.chiffre4.Text = chiffre1d
                    Else
                        calculstyle.chiffre3.Text = chiffre1d
                        calculstyle.chiffre4.Text = chiffre3g
                    End If
                    calculstyle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the rows of one form can differ in
                    ' which operand comes first.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculstyle.chiffre3.Text = chiffre3g
                        calculstyle.chiffre4.Text = chiffre1d
                    Else
                        calculstyle.chiffre3.Text = chiffre1d
                        calculstyle.chiffre4.Text = chiffre3g
                    End If
                    calculstyle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculstyle.chiffre3.Text = chiffre3g
                        calculstyle.chiffre4.Text = chiffre1d
                    Else
                        calculstyle.chiffre3.Text = chiffre1d
                        calculstyle.chiffre4.Text = chiffre3g
                    End If
                    calculstyle.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculstyle.chiffre5.Text = chiffre4h
                    calculstyle.chiffre6.Text = chiffre1b
                    calculstyle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculstyle.chiffre5.Text = chiffre4h
                        calculstyle.chiffre6.Text = chiffre1b
                    Else
                        calculstyle.chiffre5.Text = chiffre1b
                        calculstyle.chiffre6.Text = chiffre4h
                    End If
                    calculstyle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculstyle.chiffre5.Text = chiffre4h
                        calculstyle.chiffre6.Text = chiffre1b
                    Else
                        calculstyle.chiffre5.Text = chiffre1b
                        calculstyle.chiffre6.Text = chiffre4h
                    End If
                    calculstyle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculstyle.chiffre5.Text = chiffre4h
                        calculstyle.chiffre6.Text = chiffre1b
                    Else
                        calculstyle.chiffre5.Text = chiffre1b
                        calculstyle.chiffre6.Text = chiffre4h
                    End If
                    calculstyle.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour are shown as "/" and their result field is disabled, so the
            ' user can only type into rows that have operands.
            If trd1 = 0 Then
                calculstyle.chiffre3.Text = "/"
                calculstyle.chiffre4.Text = "/"
                calculstyle.resultat2.Text = "/"
                calculstyle.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculstyle.chiffre5.Text = "/"
                calculstyle.chiffre6.Text = "/"
                calculstyle.resultat3.Text = "/"
                calculstyle.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, which leaves a single
            ' equation.
            If trd1 = 0 And trh1 = 0 Then
                calculstyle.total.Text = "/"
                calculstyle.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written to the first
            ' row's label pair always, and to the other rows' pairs only when those rows have
            ' operands.
            If chiffremultiple = 1 Then
                calculstyle.m1.Text = nombrechiffre & " x"
                calculstyle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculstyle.m3.Text = nombrechiffre & " x"
                    calculstyle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculstyle.m5.Text = nombrechiffre & " x"
                    calculstyle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when attempt one did not snap. The piece is matched within
        ' 10 of ctrl.Left - 30, and that piece's g key (codes 1–4) supplies chiffre2g. Example:
        ' ctrl at Left 300 and a drop at Left 262 give 262 - 270 = -8, so the piece snaps to Left
        ' 270.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= -10 And triangle45_3.Left - (ctrl.Left - 30) <= 10 And triangle45_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_3.Top = ctrl.Top
                                        triangle45_3.Left = ctrl.Left - 30
                                        triangle45_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not cleared at
                                        ' the start of the routine.
                                        gauche = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Probe for a disabled piece exactly 30 to the left at the same Top, through its d
            ' key. Codes 1 or 4 accept; anything else undoes the drop and exits.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row two of
                                            ' this attempt's form.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same below-neighbour probe as in attempt one. It reuses chiffre4h for row three and
            ' records success in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as attempt one, run before this attempt's form is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_3" Then
                                    triangle45_3.Enabled = True
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    triangle45_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt two: row one pairs chiffre2g with chiffre1d, and row two pairs
            ' chiffre3d with chiffre1g. Row three pairs chiffre4h with chiffre1b. Sign and
            ' ordering follow operation as in attempt one.
            If trg2 = 1 Then
                Dim calculstyle As New calculseul
                calculstyle.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculstyle.chiffre1.Text = chiffre2g
                    calculstyle.chiffre2.Text = chiffre1d
                    calculstyle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger of chiffre2g and chiffre1d first; a tie falls to
                    ' the else branch.
                    If chiffre2g > chiffre1d Then
                        calculstyle.chiffre1.Text = chiffre2g
                        calculstyle.chiffre2.Text = chiffre1d
                    Else
                        calculstyle.chiffre1.Text = chiffre1d
                        calculstyle.chiffre2.Text = chiffre2g
                    End If
                    calculstyle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, drawn the same way as in attempt
                    ' one.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculstyle.chiffre1.Text = chiffre2g
                        calculstyle.chiffre2.Text = chiffre1d
                    Else
                        calculstyle.chiffre1.Text = chiffre1d
                        calculstyle.chiffre2.Text = chiffre2g
                    End If
                    calculstyle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculstyle.chiffre1.Text = chiffre2g
                        calculstyle.chiffre2.Text = chiffre1d
                    Else
                        calculstyle.chiffre1.Text = chiffre1d
                        calculstyle.chiffre2.Text = chiffre2g
                    End If
                    calculstyle.signe1.Text = ":"
                End If
                ' Row two appears only when the left-hand neighbour probe set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculstyle.chiffre3.Text = chiffre3d
                        calculstyle.chiffre4.Text = chiffre1g
                        calculstyle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only when the below-neighbour probe set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculstyle.chiffre5.Text = chiffre4h
                        calculstyle.chiffre6.Text = chiffre1b
                        calculstyle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their result fields disabled, as in
                ' attempt one.
                If trd2 = 0 Then
                    calculstyle.chiffre3.Text = "/"
                    calculstyle.chiffre4.Text = "/"
                    calculstyle.resultat2.Text = "/"
                    calculstyle.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculstyle.chiffre5.Text = "/"
                    calculstyle.chiffre6.Text = "/"
                    calculstyle.resultat3.Text = "/"
                    calculstyle.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculstyle.total.Text = "/"
                    calculstyle.total.Enabled = False
                End If
                ' Label pairs are prefixed only for rows that have operands, mirroring attempt
                ' one.
                If chiffremultiple = 1 Then
                    calculstyle.m1.Text = nombrechiffre & " x"
                    calculstyle.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculstyle.m3.Text = nombrechiffre & " x"
                        calculstyle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculstyle.m5.Text = nombrechiffre & " x"
                        calculstyle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side attempt snapped. The piece goes on top of
        ' a placed piece, so the tolerance expression adds 53 back. Example: ctrl.Top 200 and a
        ' drop at Top 150 give 150 - 200 + 53 = 3, within ±10, so Top snaps to 147 and Left to
        ' ctrl.Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle45_3.Top - ctrl.Top + 53 <= 10 And triangle45_3.Top - ctrl.Top + 53 >= -10 And triangle45_3.Left - ctrl.Left <= 10 And triangle45_3.Left - ctrl.Left >= -10 Then
                                    ' The placed piece's h key must report 2 or 4; the number read
                                    ' back becomes chiffre2h for row one.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_3.Top = ctrl.Top - 53
                                        triangle45_3.Left = ctrl.Left
                                        triangle45_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Probe for a disabled piece exactly 30 to the left at the same Top, through its d key
            ' (codes 1 or 4). It gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Probe for a disabled piece exactly 30 to the right at the same Top, through its g
            ' key. Any code outside 1–4 undoes the drop and exits.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_3.Left + 30 = ctrl3.Left And triangle45_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as the other attempts; it must pass before the form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_3" Then
                                    triangle45_3.Enabled = True
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    triangle45_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt three: row one pairs chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim calculstyle As New calculseul
                calculstyle.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculstyle.chiffre1.Text = chiffre2h
                    calculstyle.chiffre2.Text = chiffre1b
                    calculstyle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division compare chiffre2h with chiffre1b and put the larger
                    ' first.
                    If chiffre2h > chiffre1b Then
                        calculstyle.chiffre1.Text = chiffre2h
                        calculstyle.chiffre2.Text = chiffre1b
                    Else
                        calculstyle.chiffre1.Text = chiffre1b
                        calculstyle.chiffre2.Text = chiffre2h
                    End If
                    calculstyle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in the earlier attempts.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculstyle.chiffre1.Text = chiffre2h
                        calculstyle.chiffre2.Text = chiffre1b
                    Else
                        calculstyle.chiffre1.Text = chiffre1b
                        calculstyle.chiffre2.Text = chiffre2h
                    End If
                    calculstyle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculstyle.chiffre1.Text = chiffre2h
                        calculstyle.chiffre2.Text = chiffre1b
                    Else
                        calculstyle.chiffre1.Text = chiffre1b
                        calculstyle.chiffre2.Text = chiffre2h
                    End If
                    calculstyle.signe1.Text = ":"
                End If

                ' Row two of this form is driven by trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculstyle.chiffre3.Text = chiffre3d
                        calculstyle.chiffre4.Text = chiffre1g
                        calculstyle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculstyle.chiffre3.Text = chiffre3d
                            calculstyle.chiffre4.Text = chiffre1g
                        Else
                            calculstyle.chiffre3.Text = chiffre1g
                            calculstyle.chiffre4.Text = chiffre3d
                        End If
                        calculstyle.signe2.Text = ":"
                    End If
                End If

                ' Row three of this form is driven by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculstyle.chiffre5.Text = chiffre4h
                        calculstyle.chiffre6.Text = chiffre1b
                        calculstyle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculstyle.chiffre5.Text = chiffre4h
                            calculstyle.chiffre6.Text = chiffre1b
                        Else
                            calculstyle.chiffre5.Text = chiffre1b
                            calculstyle.chiffre6.Text = chiffre4h
                        End If
                        calculstyle.signe3.Text = ":"
                    End If
                End If

                ' Rows without operands show "/" and have their result fields disabled.
                If trd3 = 0 Then
                    calculstyle.chiffre3.Text = "/"
                    calculstyle.chiffre4.Text = "/"
                    calculstyle.resultat2.Text = "/"
                    calculstyle.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculstyle.chiffre5.Text = "/"
                    calculstyle.chiffre6.Text = "/"
                    calculstyle.resultat3.Text = "/"
                    calculstyle.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculstyle.total.Text = "/"
                    calculstyle.total.Enabled = False
                End If
                ' Label pairs are prefixed only for rows that have operands, as in the other
                ' attempts.
                If chiffremultiple = 1 Then
                    calculstyle.m1.Text = nombrechiffre & " x"
                    calculstyle.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculstyle.m3.Text = nombrechiffre & " x"
                        calculstyle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculstyle.m5.Text = nombrechiffre & " x"
                        calculstyle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful snap, whichever attempt produced it. The early
        ' exits above skip this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt snapped, so the piece goes back to triangle45_2's position. Its Enabled state
        ' is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_3.Top = triangle45_2.Top
            triangle45_3.Left = triangle45_2.Left
        End If
    End Sub
End Class
