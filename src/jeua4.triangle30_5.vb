' Handles the mouse release on the draggable triangle piece triangle30_5 in Panel1. A right click
' swaps it for triangle30_6, while any other release tries to snap it next to an already placed
' piece whose matching edge has an accepted couleur, then checks its other sides against placed
' pieces, and on a mismatch or overlap sends it back to triangle30_2's position. Three snap
' attempts run in order: a placed piece on its left, one on its right, then one below it; each
' later attempt runs only when the earlier ones found nothing, and each has its own set of tr
' flags. After a successful attempt a calculseul form is shown, with up to three operand rows that
' pair the neighbours' numbers with this piece's fixed chiffre1g, chiffre1d and chiffre1b under
' the operator picked by operation. All of this runs through form-level fields shared with
' couleur_triangle and chiffrage: couleur1 and chiffre are set before those calls, and couleur,
' chiffred, chiffreg and chiffreh are read right after them.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle30_5. A button value other than 1 or 2
    ''' skips both branches below and still goes through every snap check. Every rejection leaves
    ''' through Exit Sub before the counter at the end, so compteurtriangle only moves when a snap
    ''' gets past all checks.
    ''' </summary>
    Private Sub triangle30_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_5.MouseUpEvent
        ' The right button swaps this control for triangle30_6. The handler leaves here, so the snap
        ' checks below do not run.
        If e.button = 2 Then
            triangle30_5.Visible = False
            triangle30_6.Visible = True
            triangle30_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown, but the placement work below runs for every button
            ' except 2.
            _mouseDown = False
        End If

        ' The nine flags are form fields, so each release resets them to stop the previous drop's
        ' results from leaking in. Suffix 1, 2 and 3 belong to the three attempts: the g flag
        ' records the snap itself, the d flag a side neighbour and the h flag a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers of this piece. As the calculseul rows further down show, chiffre1g is
        ' paired with a placed piece on its left, chiffre1d with one on its right and chiffre1b
        ' with one below it.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 9
        ' First attempt: build every even-numbered name from triangle1_2 to triangle61_6 and look
        ' for a placed piece that this one can sit to the right of. Because only even suffixes are
        ' built, triangle30_5 is never a candidate for itself here. Each of the 183 names costs a
        ' full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The loop goes on after a match. If two placed pieces qualify, the later one in
                ' control order sets the final position and chiffre2d.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed. Pieces close to socle1 are
                        ' left out: with socle1.Top 500 and triangle1_1.Height 53, only a
                        ' candidate whose Top is below 447 is considered.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d; the length of 12 only caps how much is
                            ' taken. couleur1 is set before couleur_triangle runs, and the test
                            ' after that call reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()
                            ' The window is 10 pixels each way around the slot 30 pixels to the
                            ' right of the candidate, at the same Top. Example: a candidate at
                            ' Left 200, Top 100 and this piece released at Left 236, Top 95 give
                            ' differences of 6 and -5. Both are inside the window, so the piece
                            ' snaps to Left 230, Top 100.
                            If ((triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10) And (triangle30_5.Left - (ctrl.Left + 30) <= 10 And triangle30_5.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Only couleur 3 or 4 is accepted on this edge. Any other couleur
                                ' inside the window rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre takes the same d-suffixed name. chiffred is read
                                    ' right after chiffrage and copied to chiffre2d before any
                                    ' later call to chiffrage can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the slot so that the
                                    ' neighbour checks below can compare Left and Top with plain
                                    ' equality.
                                    triangle30_5.Top = ctrl.Top
                                    triangle30_5.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the same test
                                    ' the scans apply to other pieces. trg1 opens the neighbour
                                    ' checks that follow.
                                    triangle30_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle30_2's
                                    ' position and the handler ends, with no counter change and no
                                    ' form.
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the snap, look for a placed even piece exactly 30 pixels to the right on the same
        ' Top. No tolerance is needed because the snap has just set exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is read through its g-suffixed name,
                                ' while the piece snapped to was read through its d-suffixed name.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: after snapping to Left 230, Top 100, only a placed
                                ' piece at exactly Left 260, Top 100 qualifies.
                                If (triangle30_5.Left + 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top) Then
                                    ' Couleur 1 or 4 is needed on this edge. Otherwise the snap is
                                    ' undone, and the piece is re-enabled so that it no longer
                                    ' counts as placed before the handler returns.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second row of
                                        ' the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Same kind of exact check, this time for a placed even piece below. It uses the
        ' h-suffixed name, needs couleur 2 or 4, and on a match fills chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' 53 is the vertical step this handler uses everywhere between a
                                ' piece and the one under it, just as 30 is the horizontal step.
                                If (triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A mismatch below also undoes the snap and returns before
                                        ' any form is shown.
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against placed odd-numbered pieces (suffixes 1, 3 and 5). It runs even
        ' when nothing snapped, and sends the piece home if it sits exactly on one of them.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The odd suffixes include triangle30_5 itself, which is disabled
                            ' after a snap and shares its own coordinates. Without the name test
                            ' it would match itself every time it had snapped.
                            If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                triangle30_5.Enabled = True
                                triangle30_5.Top = triangle30_2.Top
                                triangle30_5.Left = triangle30_2.Left
                                triangle30_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap in the first attempt builds this form. Show is modeless, so the handler
        ' carries on and fills the fields of a form that is already visible.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Row one pairs the number of the piece snapped to, chiffre2d, with chiffre1g. For
            ' operation 1 the order is fixed.
            If operation = 1 Then
                calcul.chiffre1.Text = "" & chiffre2d
                calcul.chiffre2.Text = "" & chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative.
                ' For example chiffre2d 3 and chiffre1g 1 show 3 - 1. Equal values take the Else
                ' branch and show the same number twice.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = "" & chiffre2d
                    calcul.chiffre2.Text = "" & chiffre1g
                Else
                    calcul.chiffre1.Text = "" & chiffre1g
                    calcul.chiffre2.Text = "" & chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2, because Rnd returns a value from 0 up to but not
                ' including 1. That makes the order of the two factors a coin toss, and Randomize
                ' reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = "" & chiffre2d
                    calcul.chiffre2.Text = "" & chiffre1g
                Else
                    calcul.chiffre1.Text = "" & chiffre1g
                    calcul.chiffre2.Text = "" & chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Whether the quotient
                ' is a whole number depends on the two values and is not checked here.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = "" & chiffre2d
                    calcul.chiffre2.Text = "" & chiffre1g
                Else
                    calcul.chiffre1.Text = "" & chiffre1g
                    calcul.chiffre2.Text = "" & chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when a right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = "" & chiffre3g
                    calcul.chiffre4.Text = "" & chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = "" & chiffre3g
                        calcul.chiffre4.Text = "" & chiffre1d
                    Else
                        calcul.chiffre3.Text = "" & chiffre1d
                        calcul.chiffre4.Text = "" & chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = "" & chiffre3g
                        calcul.chiffre4.Text = "" & chiffre1d
                    Else
                        calcul.chiffre3.Text = "" & chiffre1d
                        calcul.chiffre4.Text = "" & chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = "" & chiffre3g
                        calcul.chiffre4.Text = "" & chiffre1d
                    Else
                        calcul.chiffre3.Text = "" & chiffre1d
                        calcul.chiffre4.Text = "" & chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row three pairs chiffre4h from the neighbour below with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = "" & chiffre4h
                    calcul.chiffre6.Text = "" & chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = "" & chiffre4h
                        calcul.chiffre6.Text = "" & chiffre1b
                    Else
                        calcul.chiffre5.Text = "" & chiffre1b
                        calcul.chiffre6.Text = "" & chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = "" & chiffre4h
                        calcul.chiffre6.Text = "" & chiffre1b
                    Else
                        calcul.chiffre5.Text = "" & chiffre1b
                        calcul.chiffre6.Text = "" & chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = "" & chiffre4h
                        calcul.chiffre6.Text = "" & chiffre1b
                    Else
                        calcul.chiffre5.Text = "" & chiffre1b
                        calcul.chiffre6.Text = "" & chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets a slash in both operands and in its result box. The
            ' result box is also disabled so no answer can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When only row one is used, total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by x in its m
            ' labels. m1 and m2 are always set; m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
                calcul.m1.Text = "" & nombrechiffre & " x"
                calcul.m2.Text = "" & nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = "" & nombrechiffre & " x"
                    calcul.m4.Text = "" & nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = "" & nombrechiffre & " x"
                    calcul.m6.Text = "" & nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when the first found nothing. It runs the same scan but
        ' looks for the slot 30 pixels to the left of a placed piece, read through its g-suffixed
        ' name and needing couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and this piece
                                ' released at Left 165, Top 104 give differences of -5 and 4, so
                                ' the piece snaps to Left 170, Top 100.
                                If ((triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10) And triangle30_5.Left - (ctrl.Left - 30) <= 10 And triangle30_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_5.Top = ctrl.Top
                                        triangle30_5.Left = ctrl.Left - 30
                                        triangle30_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and nothing in this
                                        ' handler sets it back.
                                        gauche = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt the side neighbour lies 30 pixels to the left. It is read through
            ' its d-suffixed name, needs couleur 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Example: after snapping to Left 170, Top 100, only a placed
                                    ' piece at exactly Left 140, Top 100 qualifies.
                                    If (triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below matches the first attempt's, writes the same chiffre4h field and
            ' uses trh2 as its flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If (triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first attempt. It runs whether or not this attempt
            ' snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second attempt. Row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g and row three chiffre4h with chiffre1b, with the same
            ' operation rules and slash handling as the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = "" & chiffre2g
                    calcul2.chiffre2.Text = "" & chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = "" & chiffre2g
                        calcul2.chiffre2.Text = "" & chiffre1d
                    Else
                        calcul2.chiffre1.Text = "" & chiffre1d
                        calcul2.chiffre2.Text = "" & chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = "" & chiffre2g
                        calcul2.chiffre2.Text = "" & chiffre1d
                    Else
                        calcul2.chiffre1.Text = "" & chiffre1d
                        calcul2.chiffre2.Text = "" & chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = "" & chiffre2g
                        calcul2.chiffre2.Text = "" & chiffre1d
                    Else
                        calcul2.chiffre1.Text = "" & chiffre1d
                        calcul2.chiffre2.Text = "" & chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = "" & chiffre3d
                        calcul2.chiffre4.Text = "" & chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = "" & chiffre3d
                            calcul2.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul2.chiffre3.Text = "" & chiffre1g
                            calcul2.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = "" & chiffre3d
                            calcul2.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul2.chiffre3.Text = "" & chiffre1g
                            calcul2.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = "" & chiffre3d
                            calcul2.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul2.chiffre3.Text = "" & chiffre1g
                            calcul2.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = "" & chiffre4h
                        calcul2.chiffre6.Text = "" & chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = "" & chiffre4h
                            calcul2.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul2.chiffre5.Text = "" & chiffre1b
                            calcul2.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = "" & chiffre4h
                            calcul2.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul2.chiffre5.Text = "" & chiffre1b
                            calcul2.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = "" & chiffre4h
                            calcul2.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul2.chiffre5.Text = "" & chiffre1b
                            calcul2.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = "" & nombrechiffre & " x"
                    calcul2.m2.Text = "" & nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = "" & nombrechiffre & " x"
                        calcul2.m4.Text = "" & nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = "" & nombrechiffre & " x"
                        calcul2.m6.Text = "" & nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side snap happened. The piece is placed
        ' directly above a placed even piece, using that piece's h-suffixed name and needing
        ' couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The window is centred 53 pixels above the candidate. Example: a
                                ' candidate at Top 200, Left 300 and this piece released at Top
                                ' 150, Left 296 give 150 - 200 + 53 = 3 and -4. Both are within
                                ' 10, so the piece moves to Top 147, Left 300.
                                If (triangle30_5.Top - ctrl.Top + 53 <= 10 And triangle30_5.Top - ctrl.Top + 53 >= -10) And (triangle30_5.Left - ctrl.Left <= 10 And triangle30_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap moves the piece onto the exact slot above, so
                                        ' the side checks that follow can use plain equality.
                                        triangle30_5.Top = ctrl.Top - 53
                                        triangle30_5.Left = ctrl.Left
                                        triangle30_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side checks for this attempt. A placed piece exactly 30 pixels to the left is read
            ' through its d-suffixed name into chiffre3d and needs couleur 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If (triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand check: a placed piece exactly 30 pixels to the right, read through its
            ' g-suffixed name into chiffre3g. It needs couleur 1 or 4 and undoes the snap on a
            ' mismatch, like the other checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If (triangle30_5.Left + 30 = ctrl3.Left And triangle30_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check once more. The piece is sent home if it lies exactly on a placed odd
            ' piece other than itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third attempt. Row one pairs chiffre2h with chiffre1b, and row two uses
            ' chiffre3d with chiffre1g when trd3 is 1, under the same operation rules as the other
            ' forms.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = "" & chiffre2h
                    calcul3.chiffre2.Text = "" & chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = "" & chiffre2h
                        calcul3.chiffre2.Text = "" & chiffre1b
                    Else
                        calcul3.chiffre1.Text = "" & chiffre1b
                        calcul3.chiffre2.Text = "" & chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = "" & chiffre2h
                        calcul3.chiffre2.Text = "" & chiffre1b
                    Else
                        calcul3.chiffre1.Text = "" & chiffre1b
                        calcul3.chiffre2.Text = "" & chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = "" & chiffre2h
                        calcul3.chiffre2.Text = "" & chiffre1b
                    Else
                        calcul3.chiffre1.Text = "" & chiffre1b
                        calcul3.chiffre2.Text = "" & chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = "" & chiffre3d
                        calcul3.chiffre4.Text = "" & chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = "" & chiffre3d
                            calcul3.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul3.chiffre3.Text = "" & chiffre1g
                            calcul3.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = "" & chiffre3d
                            calcul3.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul3.chiffre3.Text = "" & chiffre1g
                            calcul3.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = "" & chiffre3d
                            calcul3.chiffre4.Text = "" & chiffre1g
                        Else
                            calcul3.chiffre3.Text = "" & chiffre1g
                            calcul3.chiffre4.Text = "" & chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = "" & chiffre4h
                        calcul3.chiffre6.Text = "" & chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = "" & chiffre4h
                            calcul3.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul3.chiffre5.Text = "" & chiffre1b
                            calcul3.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = "" & chiffre4h
                            calcul3.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul3.chiffre5.Text = "" & chiffre1b
                            calcul3.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = "" & chiffre4h
                            calcul3.chiffre6.Text = "" & chiffre1b
                        Else
                            calcul3.chiffre5.Text = "" & chiffre1b
                            calcul3.chiffre6.Text = "" & chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = "" & nombrechiffre & " x"
                    calcul3.m2.Text = "" & nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = "" & nombrechiffre & " x"
                        calcul3.m4.Text = "" & nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = "" & nombrechiffre & " x"
                        calcul3.m6.Text = "" & nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any of the three snaps counts as one placed piece, and the running total is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = "" & compteurtriangle
        End If
        ' Nothing snapped, so the piece goes back to triangle30_2's position. Its Enabled state is
        ' left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_5.Top = triangle30_2.Top
            triangle30_5.Left = triangle30_2.Left
        End If
    End Sub
End Class
