' Handles the mouse release of the draggable piece triangle8_5 inside Panel1. A release with
' button value 2 swaps it for triangle8_6. Any other release tries to snap the piece onto an
' already placed (disabled) piece in one of three placements, tried in order, and then checks its
' remaining sides against further placed neighbours. Each accepted side reads a value from the
' neighbour through couleur_triangle and chiffrage, which communicate through the shared fields
' couleur1, couleur, chiffre and chiffreg/chiffred/chiffreh. A failed check sends the piece back
' to triangle8_2's position and ends the handler; a successful snap opens a new calculseul form
' with one operand pair per matched side, chosen by the shared operation code, and increases
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The placements are exclusive: the second is tried only when trg1 = 0 and the third only when
    ''' trg1 and trg2 are both 0. Every flag is zeroed at the start, so each release decides only
    ''' from the current control positions and not from an earlier drop.
    ''' </summary>
    Private Sub triangle8_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_5.MouseUpEvent
        ' With button value 2 the piece is replaced by triangle8_6 straight away. Exit Sub means
        ' none of the snapping below runs, and the hidden piece keeps the position where it was
        ' released.
        If e.button = 2 Then
            triangle8_5.Visible = False
            triangle8_6.Visible = True
            triangle8_6.BringToFront()
            Exit Sub
        End If
        ' Button value 1 clears _mouseDown. Any other value except 2 leaves that flag as it is,
        ' but still goes through all of the snapping logic.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' For each placement 1, 2 or 3, trg records a matched anchor, trd a matched second
        ' neighbour and trh a matched third neighbour. These flags decide which form rows are
        ' filled and whether the counter moves, so they must start at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own values, paired in the form with values read from neighbours:
        ' chiffre1g with values taken from codes ending in d, chiffre1d with codes ending in g,
        ' and chiffre1b with codes ending in h.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 1
        ' First placement: build every name triangleA_B with A from 1 to 61 and B equal to 2, 4 or
        ' 6, then find it in Panel1.Controls by name. Only disabled controls whose Top lies above
        ' socle1.Top minus triangle1_1's height can act as the anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    ' The lookup walks the whole Panel1.Controls collection for each of the 183
                    ' generated names, so every scan block below costs 183 passes over the panel's
                    ' controls.
                    If ctrl.Name = triangle Then

                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d". The length 12 simply takes the rest
                            ' of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so couleur1 has to be
                            ' assigned before couleur_triangle runs.
                            couleur_triangle()
                            ' Snap window: the piece must lie within 10 pixels, both ways, of the
                            ' spot 30 pixels right of the anchor at the same Top. Example: an
                            ' anchor at Left 100, Top 200 and a release at Left 138, Top 195 give
                            ' 138 - 130 = 8 and 195 - 200 = -5. Both are in range, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left + 30) <= 10 And triangle8_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this side. Any other value inside
                                ' the snap window rejects the drop; Enabled is left alone here
                                ' because the piece has not been disabled yet.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is assigned, and its
                                    ' result is read from chiffred. It becomes row 1's neighbour
                                    ' value.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly to the anchor, which is what
                                    ' allows the later neighbour scans to use exact equality
                                    ' instead of a tolerance.
                                    triangle8_5.Top = ctrl.Top
                                    triangle8_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; the scans in this
                                    ' handler recognise placed pieces by the same Enabled = False
                                    ' test.
                                    triangle8_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected anchor puts the piece back where triangle8_2 sits
                                    ' and ends the handler, with no form and no count.
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second side of placement 1: look for a placed control exactly 30 pixels to the right at
        ' the same Top, and read its code ending in g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because the piece's Left and Top
                                ' were just copied from the anchor. A neighbour misaligned by even
                                ' one pixel is ignored rather than rejected.
                                If triangle8_5.Left + 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                    ' Only couleur 1 or 4 accepts this side. Otherwise the snap is
                                    ' undone: the piece returns to triangle8_2's position and is
                                    ' re-enabled, because it was disabled when it snapped.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the right-hand neighbour's value for row
                                        ' 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side of placement 1: look for a placed control exactly 53 pixels below at the same
        ' Left, and read its code ending in h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: a piece at Top 200 and Left 130 matches a disabled
                                ' control at Top 253 and Left 130.
                                If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then

                                    ' Only couleur 2 or 4 accepts this side. A rejection undoes
                                    ' the snap as for the second side; trg1 stays 1, but Exit Sub
                                    ' skips the form and the counter.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h holds the bottom neighbour's value for row 3
                                        ' of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over odd-suffixed names (B = 1, 3 or 5). A disabled control at exactly the
        ' piece's Top and Left means the spot is taken, so the piece goes back to triangle8_2 and
        ' is re-enabled. This check runs even when no anchor matched, and then compares against
        ' the release position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle8_5 has the odd suffix 5 and is disabled after a snap, so
                            ' without the name test it would match itself whenever it has snapped.
                            If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                triangle8_5.Enabled = True
                                triangle8_5.Top = triangle8_2.Top
                                triangle8_5.Left = triangle8_2.Left
                                triangle8_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Only a matched anchor opens the form. A new calculseul instance is created each time, so
        ' every successful drop opens its own window.
        If trg1 = 1 Then
            Dim f90 As calculseul
            f90 = New calculseul
            f90.Show()
            ' Operation 1 shows the anchor value first with "+". An operation code outside 1 to 4
            ' leaves row 1's operands and sign unset.
            If operation = 1 Then
                f90.chiffre1.Text = chiffre2d
                f90.chiffre2.Text = chiffre1g
                f90.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For operation 2 the operand that compares greater goes first, so values 3 and 7
                ' show as 7 - 3. With equal values the Else branch shows the same number twice.
                If chiffre2d > chiffre1g Then
                    f90.chiffre1.Text = chiffre2d
                    f90.chiffre2.Text = chiffre1g

                Else
                    f90.chiffre1.Text = chiffre1g
                    f90.chiffre2.Text = chiffre2d

                End If
                f90.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. Example: Rnd = 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    f90.chiffre1.Text = chiffre2d
                    f90.chiffre2.Text = chiffre1g
                Else
                    f90.chiffre1.Text = chiffre1g
                    f90.chiffre2.Text = chiffre2d
                End If
                f90.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    f90.chiffre1.Text = chiffre2d
                    f90.chiffre2.Text = chiffre1g

                Else
                    f90.chiffre1.Text = chiffre1g
                    f90.chiffre2.Text = chiffre2d
                End If
                f90.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched, pairing chiffre3g with
            ' chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    f90.chiffre3.Text = chiffre3g
                    f90.chiffre4.Text = chiffre1d
                    f90.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f90.chiffre3.Text = chiffre3g
                        f90.chiffre4.Text = chiffre1d

                    Else
                        f90.chiffre3.Text = chiffre1d
                        f90.chiffre4.Text = chiffre3g

                    End If
                    f90.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each randomised row draws its own order, so the three rows of one form can
                    ' be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        f90.chiffre3.Text = chiffre3g
                        f90.chiffre4.Text = chiffre1d

                    Else
                        f90.chiffre3.Text = chiffre1d
                        f90.chiffre4.Text = chiffre3g
                    End If
                    f90.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f90.chiffre3.Text = chiffre3g
                        f90.chiffre4.Text = chiffre1d

                    Else
                        f90.chiffre3.Text = chiffre1d
                        f90.chiffre4.Text = chiffre3g

                    End If
                    f90.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the bottom neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    f90.chiffre5.Text = chiffre4h
                    f90.chiffre6.Text = chiffre1b
                    f90.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f90.chiffre5.Text = chiffre4h
                        f90.chiffre6.Text = chiffre1b

                    Else
                        f90.chiffre5.Text = chiffre1b
                        f90.chiffre6.Text = chiffre4h

                    End If
                    f90.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        f90.chiffre5.Text = chiffre4h
                        f90.chiffre6.Text = chiffre1b

                    Else
                        f90.chiffre5.Text = chiffre1b
                        f90.chiffre6.Text = chiffre4h
                    End If
                    f90.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f90.chiffre5.Text = chiffre4h
                        f90.chiffre6.Text = chiffre1b

                    Else
                        f90.chiffre5.Text = chiffre1b
                        f90.chiffre6.Text = chiffre4h

                    End If
                    f90.signe3.Text = ":"
                End If
            End If
            ' A side without a matched neighbour shows "/" in both operand boxes and in its result
            ' box, and that result box is disabled.
            If trd1 = 0 Then
                f90.chiffre3.Text = "/"
                f90.chiffre4.Text = "/"
                f90.resultat2.Text = "/"
                f90.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                f90.chiffre5.Text = "/"
                f90.chiffre6.Text = "/"
                f90.resultat3.Text = "/"
                f90.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                f90.total.Text = "/"
                f90.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 3 gives "3 x". Rows without a
            ' neighbour keep their labels unchanged.
            If chiffremultiple = 1 Then
                f90.m1.Text = nombrechiffre & " x"
                f90.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f90.m3.Text = nombrechiffre & " x"
                    f90.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f90.m5.Text = nombrechiffre & " x"
                    f90.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If
        ' Second placement: the piece must lie within 10 pixels of the spot 30 pixels left of an
        ' anchor. The anchor's code ending in g must give couleur 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives a target of Left 70, so a
                                ' release at Left 75 is 5 pixels off and snaps.
                                If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left - 30) <= 10 And triangle8_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's value for row 1, paired
                                        ' later with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle8_5.Top = ctrl.Top
                                        triangle8_5.Left = ctrl.Left - 30
                                        triangle8_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second side of placement 2: a placed control exactly 30 pixels further left, read
            ' through its code ending in d. It accepts couleur 3 or 4, and its value goes to row 2
            ' with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in placement 1, a rejected neighbour re-enables
                                            ' the piece and sends it back, with no form and no
                                            ' count.
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third side of placement 2, the same as placement 1: a control 53 pixels below, code
            ' ending in h, accepting couleur 2 or 4.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as for placement 1, run after the placement 2 scans. When
            ' trg2 is 0 it compares against the release position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for placement 2: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. Each row uses the same
            ' per-operation ordering as placement 1.
            If trg2 = 1 Then
                Dim f91 As calculseul
                f91 = New calculseul
                f91.Show()
                If operation = 1 Then
                    f91.chiffre1.Text = chiffre2g
                    f91.chiffre2.Text = chiffre1d
                    f91.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For subtraction the greater operand goes first, so the displayed difference
                    ' is not negative for numeric values.
                    If chiffre2g > chiffre1d Then
                        f91.chiffre1.Text = chiffre2g
                        f91.chiffre2.Text = chiffre1d

                    Else
                        f91.chiffre1.Text = chiffre1d
                        f91.chiffre2.Text = chiffre2g

                    End If
                    f91.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f91.chiffre1.Text = chiffre2g
                        f91.chiffre2.Text = chiffre1d
                    Else
                        f91.chiffre1.Text = chiffre1d
                        f91.chiffre2.Text = chiffre2g
                    End If
                    f91.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f91.chiffre1.Text = chiffre2g
                        f91.chiffre2.Text = chiffre1d

                    Else
                        f91.chiffre1.Text = chiffre1d
                        f91.chiffre2.Text = chiffre2g
                    End If
                    f91.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour matched, which is recorded in trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        f91.chiffre3.Text = chiffre3d
                        f91.chiffre4.Text = chiffre1g
                        f91.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f91.chiffre3.Text = chiffre3d
                            f91.chiffre4.Text = chiffre1g

                        Else
                            f91.chiffre3.Text = chiffre1g
                            f91.chiffre4.Text = chiffre3d

                        End If
                        f91.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            f91.chiffre3.Text = chiffre3d
                            f91.chiffre4.Text = chiffre1g
                        Else
                            f91.chiffre3.Text = chiffre1g
                            f91.chiffre4.Text = chiffre3d
                        End If
                        f91.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f91.chiffre3.Text = chiffre3d
                            f91.chiffre4.Text = chiffre1g

                        Else
                            f91.chiffre3.Text = chiffre1g
                            f91.chiffre4.Text = chiffre3d

                        End If
                        f91.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        f91.chiffre5.Text = chiffre4h
                        f91.chiffre6.Text = chiffre1b
                        f91.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f91.chiffre5.Text = chiffre4h
                            f91.chiffre6.Text = chiffre1b

                        Else
                            f91.chiffre5.Text = chiffre1b
                            f91.chiffre6.Text = chiffre4h

                        End If
                        f91.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            f91.chiffre5.Text = chiffre4h
                            f91.chiffre6.Text = chiffre1b

                        Else
                            f91.chiffre5.Text = chiffre1b
                            f91.chiffre6.Text = chiffre4h
                        End If
                        f91.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f91.chiffre5.Text = chiffre4h
                            f91.chiffre6.Text = chiffre1b

                        Else
                            f91.chiffre5.Text = chiffre1b
                            f91.chiffre6.Text = chiffre4h

                        End If
                        f91.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes for sides without a neighbour, the same as for
                ' placement 1.
                If trd2 = 0 Then
                    f91.chiffre3.Text = "/"
                    f91.chiffre4.Text = "/"
                    f91.resultat2.Text = "/"
                    f91.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    f91.chiffre5.Text = "/"
                    f91.chiffre6.Text = "/"
                    f91.resultat3.Text = "/"
                    f91.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f91.total.Text = "/"
                    f91.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as for placement 1, using this
                ' placement's flags.
                If chiffremultiple = 1 Then
                    f91.m1.Text = nombrechiffre & " x"
                    f91.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f91.m3.Text = nombrechiffre & " x"
                        f91.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f91.m5.Text = nombrechiffre & " x"
                        f91.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If

        ' Third placement, tried only when neither side placement matched: the piece must lie
        ' within 10 pixels of the spot 53 pixels above an anchor. The anchor's code ending in h
        ' must give couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300 gives a target of Top 247. A
                                ' release at Top 250 gives 250 - 300 + 53 = 3, which is in range,
                                ' so the piece snaps to Top 247.
                                If triangle8_5.Top - ctrl.Top + 53 <= 10 And triangle8_5.Top - ctrl.Top + 53 >= -10 And triangle8_5.Left - ctrl.Left <= 10 And triangle8_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's value for row 1, paired
                                        ' later with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle8_5.Top = ctrl.Top - 53
                                        triangle8_5.Left = ctrl.Left
                                        triangle8_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbours of placement 3: a control 30 pixels to the left (code ending in d,
            ' couleur 3 or 4) and one 30 pixels to the right (code ending in g, couleur 1 or 4).
            ' Both set trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is what row 2 shows for this placement.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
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
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle8_5.Left + 30 = ctrl3.Left And triangle8_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check, run after the placement 3 scans.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for placement 3: row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g when trd3 is 1. Row 3 is filled only when trh3 is 1.
            If trg3 = 1 Then
                Dim f92 As calculseul
                f92 = New calculseul
                f92.Show()
                If operation = 1 Then
                    f92.chiffre1.Text = chiffre2h
                    f92.chiffre2.Text = chiffre1b
                    f92.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        f92.chiffre1.Text = chiffre2h
                        f92.chiffre2.Text = chiffre1b

                    Else
                        f92.chiffre1.Text = chiffre1b
                        f92.chiffre2.Text = chiffre2h

                    End If
                    f92.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same two-way random draw as above: Int gives 1 or 2.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f92.chiffre1.Text = chiffre2h
                        f92.chiffre2.Text = chiffre1b
                    Else
                        f92.chiffre1.Text = chiffre1b
                        f92.chiffre2.Text = chiffre2h
                    End If
                    f92.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f92.chiffre1.Text = chiffre2h
                        f92.chiffre2.Text = chiffre1b

                    Else
                        f92.chiffre1.Text = chiffre1b
                        f92.chiffre2.Text = chiffre2h

                    End If
                    f92.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        f92.chiffre3.Text = chiffre3d
                        f92.chiffre4.Text = chiffre1g
                        f92.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f92.chiffre3.Text = chiffre3d
                            f92.chiffre4.Text = chiffre1g

                        Else
                            f92.chiffre3.Text = chiffre1g
                            f92.chiffre4.Text = chiffre3d

                        End If
                        f92.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            f92.chiffre3.Text = chiffre3d
                            f92.chiffre4.Text = chiffre1g
                        Else
                            f92.chiffre3.Text = chiffre1g
                            f92.chiffre4.Text = chiffre3d
                        End If
                        f92.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f92.chiffre3.Text = chiffre3d
                            f92.chiffre4.Text = chiffre1g

                        Else
                            f92.chiffre3.Text = chiffre1g
                            f92.chiffre4.Text = chiffre3d

                        End If
                        f92.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        f92.chiffre5.Text = chiffre4h
                        f92.chiffre6.Text = chiffre1b
                        f92.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f92.chiffre5.Text = chiffre4h
                            f92.chiffre6.Text = chiffre1b

                        Else
                            f92.chiffre5.Text = chiffre1b
                            f92.chiffre6.Text = chiffre4h

                        End If
                        f92.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            f92.chiffre5.Text = chiffre4h
                            f92.chiffre6.Text = chiffre1b

                        Else
                            f92.chiffre5.Text = chiffre1b
                            f92.chiffre6.Text = chiffre4h
                        End If
                        f92.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f92.chiffre5.Text = chiffre4h
                            f92.chiffre6.Text = chiffre1b

                        Else
                            f92.chiffre5.Text = chiffre1b
                            f92.chiffre6.Text = chiffre4h

                        End If
                        f92.signe3.Text = ":"
                    End If
                End If
                ' Sides without a neighbour get "/" and disabled result boxes, and the total box
                ' is disabled only when both extra rows are empty.
                If trd3 = 0 Then
                    f92.chiffre3.Text = "/"
                    f92.chiffre4.Text = "/"
                    f92.resultat2.Text = "/"
                    f92.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    f92.chiffre5.Text = "/"
                    f92.chiffre6.Text = "/"
                    f92.resultat3.Text = "/"
                    f92.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f92.total.Text = "/"
                    f92.total.Enabled = False
                End If
                ' Multiplier labels for placement 3 follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    f92.m1.Text = nombrechiffre & " x"
                    f92.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f92.m3.Text = nombrechiffre & " x"
                        f92.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f92.m5.Text = nombrechiffre & " x"
                        f92.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If

        ' Any matched anchor increases compteurtriangle and shows it in compteur. Paths that exit
        ' early never reach this line, so a rejected drop is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor matched in any placement, the piece returns to triangle8_2's position.
        ' Enabled was never cleared on this path, so the piece can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_5.Top = triangle8_2.Top
            triangle8_5.Left = triangle8_2.Left
        End If
    End Sub

End Class
