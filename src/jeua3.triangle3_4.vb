' Handles the release of the draggable piece triangle3_4 on the board in Panel1. A right click
' swaps it for triangle3_5. Any other release tries to snap it beside an already placed
' odd-numbered triangle and, if that works, opens a calculseul exercise built from the numbers on
' the touching sides. Three anchor cases are tried in order: anchor on the left, anchor on the
' right, then anchor above, and each later case runs only when the earlier ones found nothing.
' After anchoring, exact-position scans look for up to two more neighbours, and a repeat check
' rejects a spot already held by another placed even-numbered piece; any mismatch sends the piece
' back to triangle3_1's position and leaves the handler. Form-level fields carry state between
' steps: couleur1 and chiffre are set before couleur_triangle and chiffrage run, couleur and
' chiffred/chiffreg/chiffreb are read right after, and the tr* flags decide which exercise rows
' are filled.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The handler moves the piece itself and fills a new calculseul form. It returns early on a
    ''' right click and on every rejected placement, so the exercise window and the counter update
    ''' at the end are reached only when the piece stays where it was snapped.
    ''' </summary>
    Private Sub triangle3_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_4.MouseUpEvent
        'clic droit
        If e.button = 2 Then
            ' A right click hides this piece and brings triangle3_5 in its place. The drop logic
            ' below does not run for triangle3_4.
            triangle3_4.Visible = False
            triangle3_5.Visible = True
            ' Bringing triangle3_5 to the front keeps it drawn above any piece that overlaps the
            ' spot where triangle3_4 was.
            triangle3_5.BringToFront()
            Exit Sub
        End If


        'relachement du clic gauche

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. A button value that is neither 1 nor 2
            ' still falls through to the placement logic below without clearing it.
            _mouseDown = False
        End If

        'l'enfant bouge le triangle

        trg1 = 0
        ' Every flag is cleared on each release. trg1, trg2 and trg3 record which anchor case
        ' snapped the piece. trdN and trhN record whether the second and third neighbours of that
        ' case were found. Each stays 0 unless a matching test below sets it.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed operands, one per side. Each is paired with the value
        ' read from the touching side of a neighbour: g with a neighbour's d, d with a neighbour's
        ' g, and h with a neighbour's b.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1h = 1

        ' Anchor case 1 walks every name triangle{a}_{b} with a from 1 to 61 and odd b (1, 3, 5).
        ' Each name is compared against every control in Panel1.Controls, so one release can scan
        ' the control list 183 times per pass.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3"; names with no matching
                ' control are simply never found by the inner loop.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, since this handler disables
                        ' triangle3_4 itself once it snaps. The piece must also have been dropped
                        ' higher than socle1's top by more than triangle1_1's height, otherwise no
                        ' anchor is considered.
                        If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid starts after the eight letters of "triangle", and a length of 12
                            ' takes the whole remaining suffix: "triangle12_3" gives "12_3", so
                            ' couleur1 becomes "coul12_3d". The trailing letter names the anchor's
                            ' side that will touch this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be assigned before this call, because the test below
                            ' reads couleur immediately afterwards and no other step here sets it.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels of the point 30 pixels right of the
                            ' anchor. Example: anchor at Left 100, Top 200 gives a target Left of
                            ' 130, so a drop at Left 135, Top 195 passes (5 and -5). A drop at
                            ' Left 145 fails (15). Only placed pieces that pass this proximity
                            ' test can reject the drop.
                            If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left + 30) <= 10 And triangle3_4.Left - (ctrl.Left + 30) >= -10 Then
                                'DE TRIANGLE VERS SELECTION
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same side key in chiffre, and its
                                    ' value is taken from chiffred right after the call to become
                                    ' the first operand of exercise row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact coordinates is what lets the neighbour
                                    ' scans and the repeat check below use strict equality instead
                                    ' of a tolerance. If several placed pieces pass the tolerance,
                                    ' each one re-snaps, and the last one scanned decides the
                                    ' position and chiffre2d.
                                    triangle3_4.Top = ctrl.Top
                                    triangle3_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle3_4 as placed, so the scans run by
                                    ' other pieces' handlers treat it as an anchor or neighbour.
                                    triangle3_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor whose side does not match sends the piece
                                    ' back to triangle3_1's position and leaves at once. Cases 2
                                    ' and 3 are never tried, no form is opened and the counter is
                                    ' not touched.
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' The neighbour scans use exact coordinates taken from the snapped position, so they only
        ' run once case 1 has anchored.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side is used because this scan looks for a placed piece
                                ' sitting to the right of triangle3_4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact match 30 pixels to the right on the same row. Example: a
                                ' piece snapped at Left 130, Top 200 matches a neighbour at Left
                                ' 160, Top 200.
                                If triangle3_4.Left + 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                    'DE TRIANGLE VERS SELECTION
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of exercise row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the anchor has snapped also re-enables
                                        ' the piece, undoing the placed mark set when it was
                                        ' anchored. This leaves it draggable again at
                                        ' triangle3_1's position.
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The b side is used because this scan looks for a placed piece
                                ' directly above triangle3_4.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Above means same Left and a Top exactly 53 smaller. Example: a
                                ' piece snapped at Top 200 matches a placed piece at Top 147 with
                                ' the same Left.
                                If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                    'DE TRIANGLE VERS SELECTION
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b becomes the first operand of exercise row 3,
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Repeat check over the even-numbered pieces (b = 2, 4, 6), the same family as
        ' triangle3_4. It runs whether or not case 1 anchored. A placed one at exactly the same
        ' Top and Left means the spot is taken. The name test excludes triangle3_4, which may
        ' itself be disabled by now.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                ' Re-enabling clears the placed mark given by the anchor step
                                ' before the piece returns to triangle3_1's position and the
                                ' handler exits, skipping the form and the counter.
                                triangle3_4.Enabled = True
                                triangle3_4.Top = triangle3_1.Top
                                triangle3_4.Left = triangle3_1.Left
                                triangle3_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' Only a successful case-1 anchor builds an exercise. Each release creates and shows a
        ' fresh calculseul form, and the operands are written after Show.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' operation picks the sign written to the form: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":".
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. Example: chiffre2d = 3 and
                ' chiffre1g = 6 give "6 - 3". Equal values take the Else branch, which writes the
                ' same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd lies in [0, 1), so Int(2 * Rnd + 1) is 1 or 2 and the operand order is a
                ' coin toss. Example: Rnd = 0.73 gives Int(2.46) = 2, so chiffre1g is written
                ' first.
                Randomize()
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. Example: chiffre2d = 2 and chiffre1g
                ' = 6 give "6 : 2".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. Its operands are
            ' chiffre3g and chiffre1d, ordered by the same per-operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If
            ' Row 3 is filled only when the piece above matched. It pairs chiffre4b with chiffre1h
            ' under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows "/" in both operands and its result field, and the
            ' result field is disabled so it cannot take an answer.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When only row 1 exists, the total field is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand label of every filled row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 gives "10 x". Rows left as "/" keep
            ' their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Case 2 runs only when case 1 found no anchor, and mirrors it with the anchor on the
        ' right of triangle3_4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's g side is keyed here because that side faces
                                ' triangle3_4, which sits to its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point is 30 pixels left of the anchor. Example:
                                ' anchor at Left 100 gives target 70, so drops with Left 60 to 80
                                ' and Top within 10 pass.
                                If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left - 30) <= 10 And triangle3_4.Left - (ctrl.Left - 30) >= -10 Then
                                    'DE TRIANGLE VERS SELECTION
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_4.Top = ctrl.Top
                                        triangle3_4.Left = ctrl.Left - 30
                                        triangle3_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case within this
                                        ' handler, and the handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The d side of a piece on the left of triangle3_4 is read for
                                    ' row 2, and couleur must be 2 or 4 there.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match 30 pixels to the left on the same row. Example:
                                    ' snapped at Left 70 matches a neighbour at Left 40.
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        'DE TRIANGLE VERS SELECTION
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' The piece-above test is the same as in case 1: same Left,
                                    ' Top exactly 53 smaller, b side with couleur 1 or 4.
                                    If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                        'DE TRIANGLE VERS SELECTION
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The repeat check runs again because case 2 may have moved the piece to a new snapped
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Case 2 rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h, using the same ordering rules per operation as case 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If

                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                ' Unmatched rows in case 2 are blanked and disabled exactly as in case 1.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Case 3 runs only when neither side anchor was found, and anchors the piece directly
        ' below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                ' The test after this call accepts a drop whose Top is within 10
                                ' of ctrl.Top + 53 and whose Left is within 10 of ctrl.Left.
                                ' Example: anchor at Top 147, Left 100 accepts Top 190 to 210 and
                                ' Left 90 to 110.
                                couleur_triangle()
                                'DE TRIANGLE VERS SELECTION

                                If triangle3_4.Top - ctrl.Top - 53 <= 10 And triangle3_4.Top - ctrl.Top - 53 >= -10 And triangle3_4.Left - ctrl.Left <= 10 And triangle3_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps 53 pixels below the anchor, which is the
                                        ' same vertical step the piece-above scans in cases 1 and
                                        ' 2 test for exactly.
                                        triangle3_4.Top = ctrl.Top + 53
                                        triangle3_4.Left = ctrl.Left
                                        triangle3_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' After a case-3 anchor, the side neighbours are looked up: the d side of a piece on
            ' the left fills row 2, and the g side of a piece on the right fills row 3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Same exact left-neighbour test as in case 2: ctrl2.Left must
                                    ' equal triangle3_4.Left - 30 on the same Top.
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        'DE TRIANGLE VERS SELECTION
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Right neighbour at exactly 30 pixels to the right on the
                                    ' same row. Its g value goes to chiffre4g, not chiffre4b.
                                    If triangle3_4.Left + 30 = ctrl3.Left And triangle3_4.Top = ctrl3.Top Then
                                        'DE TRIANGLE VERS SELECTION
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The repeat check runs once more for the case-3 position before the form is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Case 3 rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If
                ' Unmatched rows in case 3 are blanked and disabled as in the other cases.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor in any case means the drop is not accepted, and the piece goes back to
        ' triangle3_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_4.Top = triangle3_1.Top
            triangle3_4.Left = triangle3_1.Left
        End If
        ' Every rejection path exits earlier, so the counter goes up by exactly one per accepted
        ' drop and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
