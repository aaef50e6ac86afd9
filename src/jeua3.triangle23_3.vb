' Handles the release of the draggable piece triangle23_3 on Panel1. A right release swaps it for
' triangle23_4, and any other release tries to attach it to a piece already placed on the board.
' Three attempts run in a fixed order, and each later one runs only if the earlier ones did not
' snap: this piece to the right of a placed piece, then to its left, then above it, each with a
' ±10 px tolerance before snapping to the exact slot. For every touching edge the code sets
' couleur1 or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or chiffred,
' chiffreg or chiffreh, so that set-call-read order must be kept. A colour mismatch or an occupied
' slot returns the piece to triangle23_2's position and ends the handler; a successful placement
' opens a calculseul window with one calculation row per touching edge and increments
' compteurtriangle.
Option Strict Off
Option Explicit On
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every rejection path first puts the piece back at triangle23_2's Top and Left and then
    ''' leaves through Exit Sub, so no calculseul window opens and compteurtriangle stays unchanged;
    ''' only a release that snaps and passes every check reaches the counter at the end.
    ''' </summary>
    Private Sub triangle23_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_3.MouseUpEvent

        ' Button 2 swaps the visible piece for triangle23_4 and brings it to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle23_3.Visible = False
            triangle23_4.Visible = True
            triangle23_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; a release with any button other than 1 or 2 still runs
        ' all the placement checks below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags describe the current drop only: trg1, trg2 and trg3 say which of the
        ' three attempts snapped the piece, and the trd and trh flags say whether a second or
        ' third edge also touches a placed piece. They are cleared on every release so that a
        ' previous drop cannot fill rows of a new calculation.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values carried by this piece: chiffre1g is paired with the d-side value of a piece
        ' on its left, chiffre1d with the g-side value of a piece on its right, and chiffre1b with
        ' the h-side value of a piece below it.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 8

        ' First attempt: a placed piece is taken as the left neighbour, and this piece snaps 30 px
        ' to its right. The loops build each name triangleA_B with A from 1 to 61 and B in 2, 4
        ' and 6, and a generated name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each generated name is compared against every control in Panel1, so this search
                ' makes 61 × 3 passes over the panel's controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed only when it is disabled. This first anchor
                        ' search also requires its Top to be less than socle1.Top -
                        ' triangle1_1.Height; the neighbour scans that follow test Enabled only.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                            ' triangle12_4 gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' read only after it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The tolerance is ±10 px on both axes around the slot just right of
                            ' ctrl. Example: ctrl at Left 100 and Top 200, piece released at Left
                            ' 135 and Top 195, gives 135 - 130 = 5 and 195 - 200 = -5, both inside
                            ' the range, so the piece snaps to Left 130 and Top 200.
                            If triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10 And triangle23_3.Left - (ctrl.Left + 30) <= 10 And triangle23_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the d side, colour codes 1 and 4 are accepted, and code 4 is
                                ' accepted on every side in this handler. Any other code returns
                                ' the piece to triangle23_2's position and ends the handler, so a
                                ' mismatch on the anchor edge never opens a calculation.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must be set before chiffrage runs, and chiffred is
                                    ' read after it. The value is kept in chiffre2d because the
                                    ' later scans call chiffrage again with other keys.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle23_3.Top = ctrl.Top
                                    triangle23_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is how these
                                    ' scans recognise placed pieces. It also lets the piece match
                                    ' itself in the overlap scan further down, which is why that
                                    ' scan excludes its own name.
                                    triangle23_3.Enabled = False
                                    trg1 = 1
                                Else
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

        ' Second edge for the first attempt: a placed piece at exactly the same Top and exactly 30
        ' px further right is the right neighbour. Its g-side colour must be 2 or 4; any other
        ' code sends the piece back, re-enables it and ends the handler.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_3.Left + 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for calculation row 2, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        ' Enabled is set back to True to undo the Enabled = False
                                        ' set when the piece snapped, so the returned piece can be
                                        ' dragged again.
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
        ' Third edge: a placed piece with the same Left and a Top exactly 53 px greater lies
        ' directly below, and its h-side code must be 3 or 4. Example: snapped at Top 200 and Left
        ' 130, the scan matches a piece at Top 253 and Left 130.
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
                                        ' Kept for calculation row 3, where it is paired with
                                        ' chiffre1b.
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

        ' Overlap check over the odd-numbered names triangleH_1, _3 and _5: if a placed piece sits
        ' at exactly this piece's Top and Left, the slot is taken and the piece goes back to
        ' triangle23_2's position. The check runs even when trg1 is 0, and it exits before any
        ' calculation window is created.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then

                                ' The piece may have been disabled by the snap above, so it is
                                ' re-enabled to be movable again.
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
        ' A calculseul window opens only when the first attempt snapped and every check above
        ' passed. Row 1 always shows the anchor pair; rows 2 and 3 are filled only when trd1 or
        ' trh1 is set, and otherwise they are marked with "/" further down.
        If trg1 = 1 Then
            Dim calculseule As New calculseul
            calculseule.Show()
            ' operation chooses the sign. 1 adds in a fixed order, 2 subtracts with the larger
            ' value first so the difference is not negative, 3 multiplies in a random order, and 4
            ' divides with the larger value first. Any other value leaves these operand and sign
            ' boxes untouched.
            If operation = 1 Then
                calculseule.chiffre1.Text = chiffre2d
                calculseule.chiffre2.Text = chiffre1g
                calculseule.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 5 and chiffre1g = 3 shows 5 - 3, while chiffre2d = 2 shows
                ' 3 - 2. On equal values the Else branch puts chiffre1g first, which yields the
                ' same pair.
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If

                calculseule.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with roughly even odds to pick
                ' which operand is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d

                End If
                calculseule.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value with chiffre1d, using the same
            ' per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre3.Text = chiffre3g
                    calculseule.chiffre4.Text = chiffre1d
                    calculseule.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If

                    calculseule.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h value with chiffre1b, using the same rules
            ' again.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre5.Text = chiffre4h
                    calculseule.chiffre6.Text = chiffre1b
                    calculseule.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If

                    calculseule.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If
                    calculseule.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If
                    calculseule.signe3.Text = ":"
                End If
            End If

            ' A row with no matching edge shows "/" in both operands and in its result, and its
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseule.chiffre3.Text = "/"
                calculseule.chiffre4.Text = "/"
                calculseule.resultat2.Text = "/"

                calculseule.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseule.chiffre5.Text = "/"
                calculseule.chiffre6.Text = "/"
                calculseule.resultat3.Text = "/"

                calculseule.resultat3.Enabled = False
            End If
            ' When neither extra row is present there is nothing to total, so the total box also
            ' gets "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseule.total.Text = "/"

                calculseule.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". m1 and m2 are always labelled, while m3 to m6 depend on trd1 and
            ' trh1; for example, nombrechiffre = 3 gives "3 x".
            If chiffremultiple = 1 Then
                calculseule.m1.Text = nombrechiffre & " x"
                calculseule.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseule.m3.Text = nombrechiffre & " x"
                    calculseule.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseule.m5.Text = nombrechiffre & " x"
                    calculseule.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Second attempt, tried only when the first did not snap: a placed piece is taken as the
        ' right neighbour, and this piece snaps 30 px to its left. Its g-side colour must be 2 or
        ' 4, and its g-side value, kept in chiffre2g, is paired with chiffre1d in row 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: ctrl at Left 100 and Top 200, piece released at Left 64
                                ' and Top 206, gives 64 - 70 = -6 and 206 - 200 = 6, both within
                                ' ±10, so the piece snaps to Left 70 and Top 200.
                                If triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10 And triangle23_3.Left - (ctrl.Left - 30) <= 10 And triangle23_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle23_3.Top = ctrl.Top
                                        triangle23_3.Left = ctrl.Left - 30
                                        triangle23_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only by this second attempt and is
                                        ' not read anywhere in this handler.
                                        gauche = 1
                                    Else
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

            ' With the piece now on the left, its second edge is a placed piece at the same Top
            ' and exactly 30 px further left. That piece's d-side colour must be 1 or 4, and its
            ' value, kept in chiffre3d, is paired with chiffre1g in row 2.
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
            ' Lower neighbour check, as in the first attempt: same Left, a Top exactly 53 px
            ' greater, and an h-side colour of 3 or 4. The value goes to chiffre4h for row 3.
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
            ' Same overlap check as after the first attempt. It runs even when trg2 is 0, and a
            ' taken slot ends the handler before any window is created.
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
            ' Calculation window for the second attempt. Row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, using
            ' the same per-operation rules as the first attempt.
            If trg2 = 1 Then
                Dim calculseule As New calculseul
                calculseule.Show()
                If operation = 1 Then
                    calculseule.chiffre1.Text = chiffre2g
                    calculseule.chiffre2.Text = chiffre1d
                    calculseule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If

                    calculseule.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If

                    calculseule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre3.Text = chiffre3d
                        calculseule.chiffre4.Text = chiffre1g
                        calculseule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If

                        calculseule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                        calculseule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If

                        calculseule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are marked with "/" and disabled exactly as in the
                ' first attempt, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    calculseule.chiffre3.Text = "/"
                    calculseule.chiffre4.Text = "/"
                    calculseule.resultat2.Text = "/"

                    calculseule.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseule.chiffre5.Text = "/"
                    calculseule.chiffre6.Text = "/"
                    calculseule.resultat3.Text = "/"

                    calculseule.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseule.total.Text = "/"

                    calculseule.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseule.m1.Text = nombrechiffre & " x"
                    calculseule.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseule.m3.Text = nombrechiffre & " x"
                        calculseule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseule.m5.Text = nombrechiffre & " x"
                        calculseule.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, tried only when neither side attempt snapped: a placed piece below is the
        ' anchor, and this piece snaps 53 px above it at the same Left. Its h-side colour must be
        ' 3 or 4, and its value, kept in chiffre2h, is paired with chiffre1b in row 1.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The test compares (Top - ctrl.Top + 53) with ±10, so the target
                                ' Top is ctrl.Top - 53. Example: ctrl at Top 300 and Left 100,
                                ' piece released at Top 250 and Left 104, gives 250 - 300 + 53 = 3
                                ' and 104 - 100 = 4, so the piece snaps to Top 247 and Left 100.
                                If triangle23_3.Top - ctrl.Top + 53 <= 10 And triangle23_3.Top - ctrl.Top + 53 >= -10 And triangle23_3.Left - ctrl.Left <= 10 And triangle23_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle23_3.Top = ctrl.Top - 53
                                        triangle23_3.Left = ctrl.Left
                                        triangle23_3.Enabled = False
                                        trg3 = 1
                                    Else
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

            ' Left neighbour: same Top, a Left exactly 30 px smaller, and a d-side colour of 1 or
            ' 4. A match stores chiffre3d and sets trd3.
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
            ' Right neighbour: same Top, a Left exactly 30 px greater, and a g-side colour of 2 or
            ' 4. A match stores chiffre3g and also sets trd3.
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
            ' Overlap check once more. A taken slot sends the piece back and ends the handler
            ' before a window is opened.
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
            ' Window for the third attempt. Row 1 pairs chiffre2h with chiffre1b, and row 2, when
            ' trd3 is set, pairs chiffre3d with chiffre1g, using the same per-operation rules as
            ' before.
            If trg3 = 1 Then
                Dim calculseule As New calculseul
                calculseule.Show()
                If operation = 1 Then
                    calculseule.chiffre1.Text = chiffre2h
                    calculseule.chiffre2.Text = chiffre1b
                    calculseule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseule.chiffre1.Text = chiffre2h
                        calculseule.chiffre2.Text = chiffre1b
                    Else
                        calculseule.chiffre1.Text = chiffre1b
                        calculseule.chiffre2.Text = chiffre2h
                    End If

                    calculseule.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseule.chiffre1.Text = chiffre2h
                        calculseule.chiffre2.Text = chiffre1b
                    Else
                        calculseule.chiffre1.Text = chiffre1b
                        calculseule.chiffre2.Text = chiffre2h
                    End If
                    calculseule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseule.chiffre1.Text = chiffre2h
                        calculseule.chiffre2.Text = chiffre1b
                    Else
                        calculseule.chiffre1.Text = chiffre1b
                        calculseule.chiffre2.Text = chiffre2h
                    End If
                    calculseule.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre3.Text = chiffre3d
                        calculseule.chiffre4.Text = chiffre1g
                        calculseule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If

                        calculseule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                        calculseule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If

                        calculseule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = ":"
                    End If
                End If

                ' Missing rows, and the total when both extra rows are missing, are marked with
                ' "/" and disabled as in the other attempts.
                If trd3 = 0 Then
                    calculseule.chiffre3.Text = "/"
                    calculseule.chiffre4.Text = "/"
                    calculseule.resultat2.Text = "/"

                    calculseule.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseule.chiffre5.Text = "/"
                    calculseule.chiffre6.Text = "/"
                    calculseule.resultat3.Text = "/"

                    calculseule.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseule.total.Text = "/"

                    calculseule.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseule.m1.Text = nombrechiffre & " x"
                    calculseule.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseule.m3.Text = nombrechiffre & " x"
                        calculseule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseule.m5.Text = nombrechiffre & " x"
                        calculseule.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' The counter goes up by one for each release that snapped the piece and passed every
        ' check, and compteur shows the new count; every rejection path has already left through
        ' Exit Sub before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' When no attempt snapped, the piece returns to triangle23_2's position. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_3.Top = triangle23_2.Top
            triangle23_3.Left = triangle23_2.Left
        End If


    End Sub


End Class
