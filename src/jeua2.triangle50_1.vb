' Handles a mouse-button release over the draggable piece triangle50_1 on Panel1: it tries to snap
' the piece next to a piece already placed, checks the piece's other neighbours, and opens an
' arithmetic exercise built from the values on the touching sides. Placed pieces are found by name
' (triangle<number>_<suffix>, numbers 1 to 61) and recognised by Enabled = False, the same mark
' this handler puts on triangle50_1 when it snaps. Three placement attempts run in a fixed order:
' to the right of a piece, to its left, then above it. Each later attempt runs only if no earlier
' one snapped. couleur_triangle and chiffrage are driven through shared form fields (couleur1 then
' couleur, chiffre then chiffred/chiffreg/chiffreh), so each name field must be set just before
' its call. A rejected drop moves the piece to triangle50_2's coordinates and leaves the handler;
' only an accepted drop increments the counter shown in compteur.
Imports AxTransPicture
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' chiffre2d, chiffre2g, chiffre2h, chiffre3d, chiffre3g and chiffre4h are not reset at the
    ''' start, so they can still hold values from an earlier drop; a row's value is only written to
    ''' the exercise when the flag set in this same call says so.
    ''' </summary>
    Private Sub triangle50_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle50_1.MouseUpEvent
        ' A right-button release (2) swaps in triangle50_2 and brings it above the other controls.
        ' The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle50_1.Visible = False
            triangle50_2.Visible = True
            triangle50_2.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button; a release of any button other than 1 or
        ' 2 still runs all the placement checks below and leaves the drag flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Flags per attempt: trg1, trg2 and trg3 record whether attempt one, two or three snapped
        ' the piece, trd* a confirmed side neighbour and trh* a confirmed neighbour below. They
        ' must start at 0 because every later block branches on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own values for its g, d and b sides. Each exercise row pairs one of them
        ' with the value read from the touching side of a neighbour, e.g. chiffre1g with chiffre2d
        ' in attempt one.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5
        ' Attempt one looks for a placed piece whose right side the drop is near. Only suffixes 2,
        ' 4 and 6 are scanned here, so triangle50_1 (suffix 1) can never match itself in this
        ' loop.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' The name is rebuilt for each pair and every control in Panel1 is compared to it
                ' by Name, so the scan makes 61 × 3 = 183 passes over the panel; e.g. a = 7, b = 4
                ' gives triangle7_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (placed) pieces count as neighbours. A piece whose Top is
                        ' not above socle1.Top minus the height of triangle1_1 is skipped in this
                        ' first search.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives coul7_4d. couleur_triangle is called with that
                            ' name in couleur1, and couleur is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A window of ±10 on both axes around the spot 30 to the right of ctrl
                            ' at the same Top. E.g. ctrl at Left 100, Top 200 and a drop at Left
                            ' 137, Top 205 give differences of 7 and 5, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10 And triangle50_1.Left - (ctrl.Left + 30) <= 10 And triangle50_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts the d side. Any other value
                                ' rejects the drop, even though it was inside the window.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the name in chiffre, and chiffred
                                    ' is copied right after it as the neighbour's value for row
                                    ' one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle50_1.Top = ctrl.Top
                                    triangle50_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle50_1 as placed. The rejection
                                    ' branches of the later neighbour checks set Enabled back to
                                    ' True, so a reverted piece is not left marked.
                                    triangle50_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the piece jumps to triangle50_2's coordinates and
                                    ' the handler ends, so no exercise opens and the counter does
                                    ' not change.
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt one, second neighbour: a placed piece exactly 30 to the right at the same Top,
        ' on the far side of triangle50_1 from the piece it snapped to. Exact equality can hold
        ' because the snap has just set Left and Top from ctrl's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side of that neighbour is looked up. Only couleur 3 or 4
                                ' is accepted, a narrower set than the 1 to 4 allowed for a d
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle50_1.Left + 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour value of row two, which
                                        ' is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        ' Enabled is restored because the snap had set it to
                                        ' False.
                                        triangle50_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Attempt one, neighbour below: a placed piece at Top + 53 with the same Left. E.g.
        ' triangle50_1 at Top 200 needs a piece at Top 253. That piece's h side must have couleur
        ' 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the one field used for the row below in all
                                        ' three attempts.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd suffixes 1, 3 and 5: a placed odd piece at exactly the same
        ' Top and Left forces the drop back. The Name test leaves out triangle50_1, which is
        ' itself disabled after a snap and would otherwise match its own position. The check runs
        ' even when attempt one did not snap, and before any exercise form is created, so a
        ' collision never opens one.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                ' Re-enabling undoes the snap, so later scans do not treat the
                                ' piece as placed.
                                triangle50_1.Enabled = True
                                triangle50_1.Top = triangle50_2.Top
                                triangle50_1.Left = triangle50_2.Left
                                triangle50_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for attempt one. A new calculseul form is shown first and then
        ' filled, one row per accepted side, so its labels are written while it is already
        ' visible.
        If trg1 = 1 Then
            Dim reponse As New calculseul
            reponse.Show()
            ' operation selects the arithmetic: 1 for +, 2 for -, 3 for x, 4 for :. For + the
            ' neighbour's value always goes first. Any other value of operation leaves row one's
            ' labels as the form created them.
            If operation = 1 Then
                reponse.chiffre1.Text = chiffre2d
                reponse.chiffre2.Text = chiffre1g
                reponse.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. E.g. chiffre2d = 3 and chiffre1g = 2
                ' give 3 - 2, while chiffre2d = 1 gives 2 - 1. Equal values take the Else branch,
                ' and both orders then read the same.
                If chiffre2d > chiffre1g Then
                    reponse.chiffre1.Text = chiffre2d
                    reponse.chiffre2.Text = chiffre1g
                Else
                    reponse.chiffre1.Text = chiffre1g
                    reponse.chiffre2.Text = chiffre2d
                End If
                reponse.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(2 * Rnd() + 1) yields 1 or 2 because
                ' Rnd returns a value from 0 up to but not including 1. E.g. Rnd = 0.7 gives
                ' Int(2.4) = 2, so this piece's own value goes first. For x the order is random
                ' instead of chosen by comparison.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    reponse.chiffre1.Text = chiffre2d
                    reponse.chiffre2.Text = chiffre1g
                Else
                    reponse.chiffre1.Text = chiffre1g
                    reponse.chiffre2.Text = chiffre2d
                End If
                reponse.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    reponse.chiffre1.Text = chiffre2d
                    reponse.chiffre2.Text = chiffre1g
                Else
                    reponse.chiffre1.Text = chiffre1g
                    reponse.chiffre2.Text = chiffre2d
                End If
                reponse.signe1.Text = ":"
            End If
            ' Row two is filled only when a neighbour on the right was confirmed. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same ordering rules per
            ' operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    reponse.chiffre3.Text = chiffre3g
                    reponse.chiffre4.Text = chiffre1d
                    reponse.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        reponse.chiffre3.Text = chiffre3g
                        reponse.chiffre4.Text = chiffre1d
                    Else
                        reponse.chiffre3.Text = chiffre1d
                        reponse.chiffre4.Text = chiffre3g
                    End If
                    reponse.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        reponse.chiffre3.Text = chiffre3g
                        reponse.chiffre4.Text = chiffre1d
                    Else
                        reponse.chiffre3.Text = chiffre1d
                        reponse.chiffre4.Text = chiffre3g
                    End If
                    reponse.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        reponse.chiffre3.Text = chiffre3g
                        reponse.chiffre4.Text = chiffre1d
                    Else
                        reponse.chiffre3.Text = chiffre1d
                        reponse.chiffre4.Text = chiffre3g
                    End If
                    reponse.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the value below, chiffre4h, with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    reponse.chiffre5.Text = chiffre4h
                    reponse.chiffre6.Text = chiffre1b
                    reponse.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        reponse.chiffre5.Text = chiffre4h
                        reponse.chiffre6.Text = chiffre1b
                    Else
                        reponse.chiffre5.Text = chiffre1b
                        reponse.chiffre6.Text = chiffre4h
                    End If
                    reponse.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        reponse.chiffre5.Text = chiffre4h
                        reponse.chiffre6.Text = chiffre1b
                    Else
                        reponse.chiffre5.Text = chiffre1b
                        reponse.chiffre6.Text = chiffre4h
                    End If
                    reponse.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        reponse.chiffre5.Text = chiffre4h
                        reponse.chiffre6.Text = chiffre1b
                    Else
                        reponse.chiffre5.Text = chiffre1b
                        reponse.chiffre6.Text = chiffre4h
                    End If
                    reponse.signe3.Text = ":"
                End If
            End If
            ' A row without a confirmed neighbour gets / in its operands and answer box, and the
            ' answer box is disabled, so only rows with real operands can be answered.
            If trd1 = 0 Then
                reponse.chiffre3.Text = "/"
                reponse.chiffre4.Text = "/"
                reponse.resultat2.Text = "/"
                reponse.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                reponse.chiffre5.Text = "/"
                reponse.chiffre6.Text = "/"
                reponse.resultat3.Text = "/"
                reponse.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row one is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                reponse.total.Text = "/"
                reponse.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x" as a prefix. m1 and m2 are always set because row one always exists here. The
            ' other pairs are set only for rows that have operands.
            If chiffremultiple = 1 Then
                reponse.m1.Text = nombrechiffre & " x"
                reponse.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    reponse.m3.Text = nombrechiffre & " x"
                    reponse.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    reponse.m5.Text = nombrechiffre & " x"
                    reponse.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt two runs only if attempt one did not snap. The drop is tested against the spot
        ' 30 to the left of a placed piece, and that piece's g side must have couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, now around ctrl.Left - 30. E.g. ctrl at
                                ' Left 100 and a drop at Left 65 give 65 - 70 = -5, so the piece
                                ' snaps to Left 70 at ctrl's Top.
                                If triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10 And triangle50_1.Left - (ctrl.Left - 30) <= 10 And triangle50_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_1.Top = ctrl.Top
                                        triangle50_1.Left = ctrl.Left - 30
                                        triangle50_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, when the piece snaps
                                        ' to the left of another piece.
                                        gauche = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt two, second neighbour: a placed piece exactly 30 further to the left at the
            ' same Top. Its d side may have any couleur from 1 to 4, and its value goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour below, under the same rule as in attempt one: Top + 53, the same Left, and
            ' an h side with couleur 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as after attempt one, run against the position chosen by
            ' attempt two.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for attempt two. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b. The ordering
            ' rules per operation match attempt one.
            If trg2 = 1 Then
                Dim reponse As New calculseul
                reponse.Show()
                ' The neighbour's g value takes the place that the d value had in attempt one, and
                ' it is set against this piece's d value.
                If operation = 1 Then
                    reponse.chiffre1.Text = chiffre2g
                    reponse.chiffre2.Text = chiffre1d
                    reponse.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        reponse.chiffre1.Text = chiffre2g
                        reponse.chiffre2.Text = chiffre1d
                    Else
                        reponse.chiffre1.Text = chiffre1d
                        reponse.chiffre2.Text = chiffre2g
                    End If
                    reponse.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        reponse.chiffre1.Text = chiffre2g
                        reponse.chiffre2.Text = chiffre1d
                    Else
                        reponse.chiffre1.Text = chiffre1d
                        reponse.chiffre2.Text = chiffre2g
                    End If
                    reponse.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        reponse.chiffre1.Text = chiffre2g
                        reponse.chiffre2.Text = chiffre1d
                    Else
                        reponse.chiffre1.Text = chiffre1d
                        reponse.chiffre2.Text = chiffre2g
                    End If
                    reponse.signe1.Text = ":"
                End If
                ' Row two depends on trd2, which only the far-left neighbour check of attempt two
                ' sets.
                If trd2 = 1 Then
                    If operation = 1 Then
                        reponse.chiffre3.Text = chiffre3d
                        reponse.chiffre4.Text = chiffre1g
                        reponse.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        reponse.chiffre5.Text = chiffre4h
                        reponse.chiffre6.Text = chiffre1b
                        reponse.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = ":"
                    End If
                End If
                ' Rows without operands get the same / placeholders and disabled boxes as in
                ' attempt one.
                If trd2 = 0 Then
                    reponse.chiffre3.Text = "/"
                    reponse.chiffre4.Text = "/"
                    reponse.resultat2.Text = "/"
                    reponse.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    reponse.chiffre5.Text = "/"
                    reponse.chiffre6.Text = "/"
                    reponse.resultat3.Text = "/"
                    reponse.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    reponse.total.Text = "/"
                    reponse.total.Enabled = False
                End If
                ' Multiplier prefixes are added for the rows in use, as in attempt one.
                If chiffremultiple = 1 Then
                    reponse.m1.Text = nombrechiffre & " x"
                    reponse.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        reponse.m3.Text = nombrechiffre & " x"
                        reponse.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        reponse.m5.Text = nombrechiffre & " x"
                        reponse.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt three runs only when neither earlier attempt snapped. The drop is tested against
        ' the spot 53 above a placed piece, using that piece's h side, which must have couleur 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 moves the target 53 above ctrl. E.g. ctrl at Top 300
                                ' and a drop at Top 250 give 250 - 300 + 53 = 3, inside the
                                ' window, so the piece snaps to Top 247 at ctrl's Left.
                                If triangle50_1.Top - ctrl.Top + 53 <= 10 And triangle50_1.Top - ctrl.Top + 53 >= -10 And triangle50_1.Left - ctrl.Left <= 10 And triangle50_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is row one's neighbour value, later paired
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle50_1.Top = ctrl.Top - 53
                                        triangle50_1.Left = ctrl.Left
                                        triangle50_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt three then checks both sides: first a piece exactly 30 to the left, whose d
            ' side is read, and then a piece exactly 30 to the right, whose g side is read. Both
            ' checks set trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the value that row two shows when trd3
                                            ' is 1.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-side check stores chiffre3g and sets the same trd3 flag as the left-side
            ' check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_1.Left + 30 = ctrl3.Left And triangle50_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more, against the position chosen by attempt three.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for attempt three. Row one pairs chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g when trd3 is 1. The ordering rules per operation
            ' match the other attempts.
            If trg3 = 1 Then
                Dim reponse As New calculseul
                reponse.Show()
                If operation = 1 Then
                    reponse.chiffre1.Text = chiffre2h
                    reponse.chiffre2.Text = chiffre1b
                    reponse.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        reponse.chiffre1.Text = chiffre2h
                        reponse.chiffre2.Text = chiffre1b
                    Else
                        reponse.chiffre1.Text = chiffre1b
                        reponse.chiffre2.Text = chiffre2h
                    End If
                    reponse.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        reponse.chiffre1.Text = chiffre2h
                        reponse.chiffre2.Text = chiffre1b
                    Else
                        reponse.chiffre1.Text = chiffre1b
                        reponse.chiffre2.Text = chiffre2h
                    End If
                    reponse.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        reponse.chiffre1.Text = chiffre2h
                        reponse.chiffre2.Text = chiffre1b
                    Else
                        reponse.chiffre1.Text = chiffre1b
                        reponse.chiffre2.Text = chiffre2h
                    End If
                    reponse.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        reponse.chiffre3.Text = chiffre3d
                        reponse.chiffre4.Text = chiffre1g
                        reponse.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            reponse.chiffre3.Text = chiffre3d
                            reponse.chiffre4.Text = chiffre1g
                        Else
                            reponse.chiffre3.Text = chiffre1g
                            reponse.chiffre4.Text = chiffre3d
                        End If
                        reponse.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        reponse.chiffre5.Text = chiffre4h
                        reponse.chiffre6.Text = chiffre1b
                        reponse.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            reponse.chiffre5.Text = chiffre4h
                            reponse.chiffre6.Text = chiffre1b
                        Else
                            reponse.chiffre5.Text = chiffre1b
                            reponse.chiffre6.Text = chiffre4h
                        End If
                        reponse.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are replaced by / and their boxes disabled, as in the other
                ' attempts.
                If trd3 = 0 Then
                    reponse.chiffre3.Text = "/"
                    reponse.chiffre4.Text = "/"
                    reponse.resultat2.Text = "/"
                    reponse.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    reponse.chiffre5.Text = "/"
                    reponse.chiffre6.Text = "/"
                    reponse.resultat3.Text = "/"
                    reponse.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    reponse.total.Text = "/"
                    reponse.total.Enabled = False
                End If
                ' Multiplier prefixes are added for the rows in use, as before.
                If chiffremultiple = 1 Then
                    reponse.m1.Text = nombrechiffre & " x"
                    reponse.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        reponse.m3.Text = nombrechiffre & " x"
                        reponse.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        reponse.m5.Text = nombrechiffre & " x"
                        reponse.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A drop is counted once, whichever attempt placed it. Every rejection above leaves the
        ' handler through Exit Sub, so a drop that was moved back never reaches this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped, so the piece goes to triangle50_2's coordinates. Enabled is not touched
        ' because no snap set it to False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_1.Top = triangle50_2.Top
            triangle50_1.Left = triangle50_2.Left
        End If
    End Sub
End Class
