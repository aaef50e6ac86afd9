' Handles the release of the draggable piece triangle39_3 inside Panel1. A right click swaps it
' for triangle39_4. Any other release tries to lock it against an already locked piece and then
' opens a calculseul exercise built from the sides that matched. Three placement paths are tried
' in a fixed order: just right of a locked piece, then just left of one, then just above one. Each
' later path runs only if the earlier ones found no anchor, so at most one path succeeds and at
' most one calculseul form opens per release. Each colour test sets couleur1, calls
' couleur_triangle and reads couleur, and each side value comes from setting chiffre and calling
' chiffrage. The form-level fields carry results from each step to the next: the trg, trd and trh
' flags and the chiffre2x to chiffre4x values. A colour clash or an overlap sends the piece back
' to triangle39_2's position and ends the handler, while an accepted placement stays disabled and
' increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads e.button as 2 for the right button and 1 for the left. Every other value falls through
    ''' to the placement logic, as the left button does, without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle39_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_3.MouseUpEvent
        ' seul, seul1 and seul2 each belong to one placement path. Path 2 needs trg1 to be 0 and
        ' path 3 needs both trg1 and trg2 to be 0, so no two of them are ever created in the same
        ' release.
        Dim seul, seul1, seul2 As calculseul
        ' Right button swaps in triangle39_4. The handler leaves here, so the placement checks below
        ' do not run on triangle39_3.
        If e.button = 2 Then 'rotation de 90°
            ' Only visibility changes here: triangle39_3 keeps its position and its Enabled state,
            ' and triangle39_4 is raised to the top of the panel's z-order so it draws over
            ' overlapping pieces.
            triangle39_3.Visible = False
            triangle39_4.Visible = True
            triangle39_4.BringToFront()
            Exit Sub
        End If
        'déplacement du triangle
        If e.button = 1 Then
            ' _mouseDown is cleared only for the left button. The checks below still run for any
            ' button other than 2.
            _mouseDown = False
        End If
        'initialisation
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three constants are the values this handler uses for triangle39_3's own side of
        ' every pair. chiffre1g is paired with chiffre2d or chiffre3d, chiffre1d with chiffre3g or
        ' chiffre2g, and chiffre1b with chiffre4h or chiffre2h.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 9
        ' Path 1 builds every name from triangle1_2 to triangle61_6 with an even suffix (2, 4 or
        ' 6) and looks each one up in Panel1.Controls by exact name. A name without a control
        ' finds nothing. The panel is walked once per name, which makes 61 × 3 = 183 full passes.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked (disabled) controls count as anchors, and only those whose
                        ' Top is less than socle1.Top minus one triangle1_1 height. For example,
                        ' with socle1.Top 500 and a height of 60, an anchor needs Top below 440.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8 letters of "triangle" and keeps
                            ' what follows, so triangle12_4 gives couleur1 = "coul12_4d". The
                            ' final letter selects which side's colour code is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is assigned before couleur_triangle is called, and couleur
                            ' is the value tested after the call, so this assignment must stay
                            ' ahead of the call.
                            couleur_triangle()

                            ' Accepts a drop within 10 either way of the spot 30 to the right of
                            ' the anchor. Example: an anchor at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195 give offsets 7 and -5, both inside ±10, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left + 30) <= 10 And triangle39_3.Left - (ctrl.Left + 30) >= -10 Then 'verification de longitude
                                ' On the anchor's d side only colour codes 2 and 4 are accepted.
                                ' Any other code, once the drop is inside the snap zone, rejects
                                ' the drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is given the same d-side name before chiffrage is
                                    ' called, and the chiffred value read afterwards is kept as
                                    ' chiffre2d. That value is paired with chiffre1g in the first
                                    ' calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's Top and sets Left to exactly
                                    ' the anchor's Left + 30. The side and lower probes below
                                    ' depend on this, because they compare coordinates for exact
                                    ' equality with no tolerance.
                                    triangle39_3.Top = ctrl.Top
                                    triangle39_3.Left = ctrl.Left + 30
                                    ' Disabling the piece is what marks it as locked. Every scan
                                    ' in this handler treats disabled controls as placed pieces.
                                    triangle39_3.Enabled = False
                                    ' The loops keep going after a match. If another candidate
                                    ' later in the scan also falls in the zone, its snap and its
                                    ' chiffre2d are the ones kept.
                                    trg1 = 1
                                Else
                                    ' A wrong colour returns the piece to triangle39_2's Top and
                                    ' Left and leaves the handler. Nothing after this runs: no
                                    ' form opens and the counter is unchanged.
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the anchor on the left, look for a locked piece exactly 30 to the right at the same
        ' Top. Unlike the anchor scan, this probe has no socle1 height limit and allows no
        ' tolerance.
        If trg1 = 1 Then
            For c = 1 To 61 'verification des cotés disponibles
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle39_3.Left + 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                    ' A right-hand neighbour whose g-side code is 1 or 4 adds a
                                    ' second pair: its chiffreg is kept as chiffre3g, and trd1
                                    ' switches on the second calculseul row.
                                    If couleur = 1 Or couleur = 4 Then 'validation couleur
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash on the side undoes the snap. The piece
                                        ' returns to triangle39_2's position, is re-enabled, and
                                        ' the handler ends before any form or counter work.
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Then look directly below: a locked piece whose Top is exactly 53 greater at the same
        ' Left, checked on its h side against codes 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 'verification des cotés disponibles
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 200, Left 130, only a
                                ' control at Top 253, Left 130 qualifies.
                                If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'validation couleur
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's chiffreh is kept as chiffre4h, and
                                        ' trh1 switches on the third calculseul row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        'verifie si le triangle n'est pas mal placé
        For h = 1 To 61
            ' The overlap check walks the odd-suffixed names (1, 3, 5). If another locked piece
            ' sits at exactly the same Top and Left, the drop is undone. It runs even when trg1 is
            ' 0, and it runs after the probes, so a rejected overlap also discards what they
            ' stored.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle39_3 from matching itself: once snapped
                            ' it is disabled too, and its own suffix 3 is among the odd ones
                            ' scanned.
                            If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                triangle39_3.Enabled = True
                                triangle39_3.Top = triangle39_2.Top
                                triangle39_3.Left = triangle39_2.Left
                                triangle39_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Path 1 succeeded, so a calculseul form is created and shown, and its rows are filled
        ' from the values gathered above.
        If trg1 = 1 Then
            seul = New calculseul
            seul.Show()
            ' operation selects the sign written to each row: 1 gives "+", 2 gives "-", 3 gives
            ' "x" and 4 gives ":". Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the two values are compared and the greater goes first. Example:
                ' chiffre2d 2 with chiffre1g 3 shows 3 then 2, so the subtraction never starts
                ' from the smaller value.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The order of the factors is random. Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2. Example: Rnd 0.7 gives Int(2.4) = 2, so chiffre1g is shown
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same rule as subtraction: the greater value is shown first.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d, using the
            ' same rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, again with the
            ' same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4h
                    seul.chiffre6.Text = chiffre1b
                    seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = ":"
                End If
            End If
            ' Rows whose neighbour was not found show "/" and have their result box disabled, so
            ' only matched rows accept an answer.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, so a form with just
            ' the first row has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two operands get a label of
            ' nombrechiffre followed by " x"; for example, nombrechiffre 5 gives "5 x". The labels
            ' for rows 2 and 3 are set only when their neighbour matched.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'validation triangle de gauche
        If trg1 = 0 Then
            ' Path 2 runs only when path 1 found no anchor. The drop must be within 10 of the spot
            ' 30 to the left of a locked piece, and that piece's g-side code must be 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 64,
                                ' Top 206 give offsets -6 and 6, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left - 30) <= 10 And triangle39_3.Left - (ctrl.Left - 30) >= -10 Then 'verification de longitude
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's chiffreg is kept as chiffre2g and is paired
                                        ' with chiffre1d in seul1's first row.
                                        chiffre2g = chiffreg
                                        triangle39_3.Top = ctrl.Top
                                        triangle39_3.Left = ctrl.Left - 30
                                        triangle39_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and nowhere else in this handler, and
                                        ' it is not among the flags reset at the start.
                                        gauche = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'verifie si un triangle ne peut etre verrouillé
            If trg2 = 1 Then
                ' With the anchor on the right, look for a locked piece exactly 30 to the left at
                ' the same Top whose d-side code is 2 or 4. Its chiffred is kept as chiffre3d for
                ' the row paired with chiffre1g.
                For c = 1 To 61 'verification des cotés disponibles
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'validation couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The lower probe is the same as path 1's: Top exactly 53 greater, same Left, h-side
            ' code 3 or 4. It stores chiffre4h but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 'verification des cotés disponibles
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'validation couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            'verifie si le triangle n'est pas mal placé
            For h = 1 To 61
                ' This is the same overlap check, now run after path 2's probes. When trg2 is 0 it
                ' compares the piece's unsnapped drop position, which exact equality almost never
                ' matches.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' seul1 has the same layout as seul, but its first row is chiffre2g with chiffre1d and
            ' its second row is chiffre3d with chiffre1g, because the neighbours sit on the
            ' opposite sides from path 1.
            If trg2 = 1 Then
                seul1 = New calculseul
                seul1.Show()
                If operation = 1 Then
                    seul1.chiffre1.Text = chiffre2g
                    seul1.chiffre2.Text = chiffre1d
                    seul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        seul1.chiffre1.Text = chiffre2g
                        seul1.chiffre2.Text = chiffre1d
                    Else
                        seul1.chiffre1.Text = chiffre1d
                        seul1.chiffre2.Text = chiffre2g
                    End If
                    seul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same coin flip as in path 1 decides which factor is shown first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                    If mul = 1 Then
                        seul1.chiffre1.Text = chiffre2g
                        seul1.chiffre2.Text = chiffre1d
                    Else
                        seul1.chiffre1.Text = chiffre1d
                        seul1.chiffre2.Text = chiffre2g
                    End If
                    seul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul1.chiffre1.Text = chiffre2g
                        seul1.chiffre2.Text = chiffre1d
                    Else
                        seul1.chiffre1.Text = chiffre1d
                        seul1.chiffre2.Text = chiffre2g
                    End If
                    seul1.signe1.Text = ":"
                End If
                ' Row 2 comes from the left-hand neighbour found by the probe 30 to the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        seul1.chiffre3.Text = chiffre3d
                        seul1.chiffre4.Text = chiffre1g
                        seul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul1.chiffre3.Text = chiffre3d
                            seul1.chiffre4.Text = chiffre1g
                        Else
                            seul1.chiffre3.Text = chiffre1g
                            seul1.chiffre4.Text = chiffre3d
                        End If
                        seul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                        If mul = 1 Then
                            seul1.chiffre3.Text = chiffre3d
                            seul1.chiffre4.Text = chiffre1g
                        Else
                            seul1.chiffre3.Text = chiffre1g
                            seul1.chiffre4.Text = chiffre3d
                        End If
                        seul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul1.chiffre3.Text = chiffre3d
                            seul1.chiffre4.Text = chiffre1g
                        Else
                            seul1.chiffre3.Text = chiffre1g
                            seul1.chiffre4.Text = chiffre3d
                        End If
                        seul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4h and chiffre1b exactly as path 1 does.
                If trh2 = 1 Then
                    If operation = 1 Then
                        seul1.chiffre5.Text = chiffre4h
                        seul1.chiffre6.Text = chiffre1b
                        seul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            seul1.chiffre5.Text = chiffre4h
                            seul1.chiffre6.Text = chiffre1b
                        Else
                            seul1.chiffre5.Text = chiffre1b
                            seul1.chiffre6.Text = chiffre4h
                        End If
                        seul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                        If mul = 1 Then
                            seul1.chiffre5.Text = chiffre4h
                            seul1.chiffre6.Text = chiffre1b
                        Else
                            seul1.chiffre5.Text = chiffre1b
                            seul1.chiffre6.Text = chiffre4h
                        End If
                        seul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            seul1.chiffre5.Text = chiffre4h
                            seul1.chiffre6.Text = chiffre1b
                        Else
                            seul1.chiffre5.Text = chiffre1b
                            seul1.chiffre6.Text = chiffre4h
                        End If
                        seul1.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows on seul1 are blanked with "/" and disabled, as on path 1.
                If trd2 = 0 Then
                    seul1.chiffre3.Text = "/"
                    seul1.chiffre4.Text = "/"
                    seul1.resultat2.Text = "/"
                    seul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    seul1.chiffre5.Text = "/"
                    seul1.chiffre6.Text = "/"
                    seul1.resultat3.Text = "/"
                    seul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seul1.total.Text = "/"
                    seul1.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: m1 and m2 are always set, and m3 to
                ' m6 only for matched rows.
                If chiffremultiple = 1 Then
                    seul1.m1.Text = nombrechiffre & " x"
                    seul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul1.m3.Text = nombrechiffre & " x"
                        seul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul1.m5.Text = nombrechiffre & " x"
                        seul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Path 3 is tried only when neither side placement found an anchor. The piece must be
        ' dropped about 53 above a locked piece, within 10 either way, and that piece's h-side
        ' code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 100 and a drop at Top 250,
                                ' Left 104 give 250 - 300 + 53 = 3 and 4, both within ±10, so the
                                ' piece snaps to Top 247, Left 100.
                                If triangle39_3.Top - ctrl.Top + 53 <= 10 And triangle39_3.Top - ctrl.Top + 53 >= -10 And triangle39_3.Left - ctrl.Left <= 10 And triangle39_3.Left - ctrl.Left >= -10 Then 'verification de longitude
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's chiffreh is kept as chiffre2h, which
                                        ' seul2's first row pairs with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle39_3.Top = ctrl.Top - 53
                                        triangle39_3.Left = ctrl.Left
                                        triangle39_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side probes for path 3: first a locked piece exactly 30 to the left whose d-side
            ' code is 2 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'validation couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Then a locked piece exactly 30 to the right whose g-side code is 1 or 4, stored in
            ' chiffre3g. A match here sets trd3, the same flag the left probe uses.
            If trg3 = 1 Then
                For f = 1 To 61 'verification des cotés disponibles
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_3.Left + 30 = ctrl3.Left And triangle39_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'validation couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            'verifie si le triangle n'est pas mal placé
            For h = 1 To 61
                ' The overlap check runs once more, this time against the position chosen by path
                ' 3.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' seul2's first row pairs chiffre2h with chiffre1b. Row 2 reads chiffre3d with
            ' chiffre1g whenever trd3 is 1, whichever side probe set the flag.
            If trg3 = 1 Then
                seul2 = New calculseul
                seul2.Show()
                If operation = 1 Then
                    seul2.chiffre1.Text = chiffre2h
                    seul2.chiffre2.Text = chiffre1b
                    seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        seul2.chiffre1.Text = chiffre2h
                        seul2.chiffre2.Text = chiffre1b
                    Else
                        seul2.chiffre1.Text = chiffre1b
                        seul2.chiffre2.Text = chiffre2h
                    End If
                    seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                    If mul = 1 Then
                        seul2.chiffre1.Text = chiffre2h
                        seul2.chiffre2.Text = chiffre1b
                    Else
                        seul2.chiffre1.Text = chiffre1b
                        seul2.chiffre2.Text = chiffre2h
                    End If
                    seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        seul2.chiffre1.Text = chiffre2h
                        seul2.chiffre2.Text = chiffre1b
                    Else
                        seul2.chiffre1.Text = chiffre1b
                        seul2.chiffre2.Text = chiffre2h
                    End If
                    seul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        seul2.chiffre3.Text = chiffre3d
                        seul2.chiffre4.Text = chiffre1g
                        seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction and division again show the greater value first.
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                        If mul = 1 Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul2.chiffre5.Text = chiffre4h
                        seul2.chiffre6.Text = chiffre1b
                        seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            seul2.chiffre5.Text = chiffre4h
                            seul2.chiffre6.Text = chiffre1b
                        Else
                            seul2.chiffre5.Text = chiffre1b
                            seul2.chiffre6.Text = chiffre4h
                        End If
                        seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre aléatoire
                        If mul = 1 Then
                            seul2.chiffre5.Text = chiffre4h
                            seul2.chiffre6.Text = chiffre1b
                        Else
                            seul2.chiffre5.Text = chiffre1b
                            seul2.chiffre6.Text = chiffre4h
                        End If
                        seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            seul2.chiffre5.Text = chiffre4h
                            seul2.chiffre6.Text = chiffre1b
                        Else
                            seul2.chiffre5.Text = chiffre1b
                            seul2.chiffre6.Text = chiffre4h
                        End If
                        seul2.signe3.Text = ":"
                    End If
                End If
                ' Blank rows on seul2 are marked "/" and disabled, as on the other paths.
                If trd3 = 0 Then
                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If
                ' The multiplier labels use the same rule here: m1 and m2 are always set, and the
                ' rest only for matched rows.
                If chiffremultiple = 1 Then
                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The placed-piece counter rises by exactly one per release that found an anchor on any
        ' path and got this far. Every rejection above exits before this point, so a rejected drop
        ' is never counted. Example: compteurtriangle 4 becomes 5 and compteur shows it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor on any path, the piece goes back to triangle39_2's Top and Left. Enabled
        ' is left as it was, since no snap ran.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_3.Top = triangle39_2.Top
            triangle39_3.Left = triangle39_2.Left
        End If

    End Sub
End Class
