' Decides what happens when the draggable piece triangle31_5 is released on Panel1. A right
' release swaps it for triangle31_6. Any other release tries to attach it to an already placed
' even-numbered piece, first to that piece's right, then to its left, then above it, and each
' later attempt runs only if the earlier ones found nothing. Each attempt turns a "triangleN_M"
' name into "coulN_M" plus an edge letter, calls couleur_triangle or chiffrage, and then reads the
' outcome from couleur or from chiffreg, chiffred or chiffreh. A wrong colour or an overlap sends
' the piece back to triangle31_2's position and ends the handler; a successful attachment opens a
' calculseul exercise form and raises the placed-piece counter.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on release, so every test below uses wherever the drag left the control. The trg, trd
    ''' and trh flags, the chiffre values and operation are not declared in this method, so they
    ''' carry over between calls and are reset below before any test.
    ''' </summary>
    Private Sub triangle31_5_MouseUpEvent(ByVal sender As Object,
                                          ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
        Handles triangle31_5.MouseUpEvent

        ' Button 2 is the right button: this control is hidden and triangle31_6 is shown in front.
        ' The snap logic below does not run for triangle31_5.
        If (e.button = 2) Then
            triangle31_5.Visible = False
            triangle31_6.Visible = True
            triangle31_6.BringToFront()
            Return
        End If

        ' Only a left release clears _mouseDown. Any button value other than 1 or 2 still runs the
        ' attachment logic and leaves _mouseDown unchanged.
        If (e.button = 1) Then

            _mouseDown = False
        End If

        ' The suffix 1, 2 or 3 names the attempt: right of, left of, or above a placed piece. trg
        ' marks the main attachment (row 1 of the form), trd row 2 and trh row 3. They must start
        ' at 0 because the end of the handler decides between counting and sending the piece home
        ' from trg1, trg2 and trg3.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle31_5's own edge values: 2 on its left edge, 8 on its right and 2 on
        ' its bottom. Each is paired with the value of the touching edge of a neighbour when the
        ' form rows are filled.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2

        ' Attempt 1 walks rows 1 to 61 and suffixes 2, 4 and 6, which gives 183 candidate names.
        ' Each name is found by scanning every control in Panel1, so one pass costs 183 full
        ' scans.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A disabled piece counts as placed; this handler uses the same convention
                        ' when it disables triangle31_5 after attaching it. Pieces whose Top is
                        ' not above socle1.Top minus one piece height are skipped.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix and keeps
                            ' the rest, so "triangle12_4" becomes "coul12_4d". The letter 'd' is
                            ' the one used whenever the neighbour lies to the left of
                            ' triangle31_5.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must hold the name before this call, because couleur is
                            ' read immediately after it.
                            couleur_triangle()
                            ' This is a tolerance window. The drop matches when triangle31_5's Top
                            ' is within 10 px of the piece's Top and its Left is within 10 px of
                            ' the piece's Left + 30. Example: a piece at Left 100, Top 200 and a
                            ' drop at Left 138, Top 195 give 138 - 130 = 8 and 195 - 200 = -5, so
                            ' it matches; a drop at Left 141 gives 11 and misses.
                            If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left + 30) <= 10 And triangle31_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this edge only colour codes 3 and 4 pass. Code 4 passes every
                                ' edge test in this handler (the others accept 1 or 4 and 2 or 4).
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same coul name. Its value is read
                                    ' from chiffred and kept as chiffre2d, the first operand of
                                    ' row 1.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to exactly Left + 30 and the same Top lets the
                                    ' neighbour tests below use exact equality instead of a
                                    ' window. Disabling the piece marks it as placed.
                                    triangle31_5.Top = ctrl.Top
                                    triangle31_5.Left = ctrl.Left + 30
                                    triangle31_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The drop is inside the window but the colour is wrong, so
                                    ' triangle31_5 goes back to triangle31_2's position. The
                                    ' handler stops with no form and no counter change.
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour: once the piece is snapped, a placed even piece exactly 30 px further
        ' right touches its right edge. That piece's 'g' colour must be 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because of the snap a few lines above.
                                ' With a piece snapped at Left 130, a neighbour must be at exactly
                                ' Left 160 and the same Top.
                                If triangle31_5.Left + 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2 and is
                                        ' paired with chiffre1d, the 8 on this piece's right edge.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This mismatch undoes the attachment: the piece goes home
                                        ' and is re-enabled so it can be dragged again, and the
                                        ' handler stops.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed even piece at the same Left and exactly 53 px lower. Its 'h'
        ' colour must be 2 or 4, and its value goes to chiffre4h for row 3 next to chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by attempts 1 and 2, and attempt 3
                                        ' also reads it in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        triangle31_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against the odd-numbered pieces (suffix 1, 3 or 5). Any placed one at
        ' exactly triangle31_5's Top and Left rejects the drop. The check runs even when attempt 1
        ' found nothing, so a rejection here also skips attempts 2 and 3.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Without the name test, triangle31_5 would match itself: it has an
                            ' odd suffix, is disabled after a snap and sits at its own position.
                            If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And
                                Not ctrl4.name = "triangle31_5" Then
                                ' The piece is re-enabled and sent home. Returning here also skips
                                ' the form and the counter.
                                triangle31_5.Enabled = True
                                triangle31_5.Top = triangle31_2.Top
                                triangle31_5.Left = triangle31_2.Left
                                triangle31_5.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful attachment opens a new calculseul form, shown before its labels are
        ' filled. Row 1 pairs chiffre2d with this piece's left value chiffre1g. operation picks
        ' the sign: 1 is '+', 2 '-', 3 'x' and 4 ':'. Any other value leaves row 1's labels as
        ' they are.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' the larger value goes first. chiffre2d = 5 and chiffre1g = 2 give "5 -
                ' 2"; chiffre2d = 1 gives "2 - 1"; equal values take the Else branch, where the
                ' order makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer. Rnd returns a value in
                ' [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2. Example: Rnd 0.7
                ' gives 2.4, then 2, so this piece's value is shown first. A product is the same
                ' in either order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ':' uses the same larger-first rule as '-'; values 8 and 2 appear as "8 : 2".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It uses the same ordering
            ' rules per operation, with chiffre3g against chiffre1d (8).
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
                    mul = Int((2 * Rnd()) + 1)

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
            ' Row 3 is filled only when the lower neighbour matched, with chiffre4h against
            ' chiffre1b (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result box.
            ' That result box is disabled so it cannot be filled.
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
            ' total is disabled only when both extra rows are empty, so an exercise with a single
            ' row has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" as its prefix
            ' labels; nombrechiffre 3 gives "3 x". m1 and m2 are always set, and m3 to m6 only for
            ' rows that exist.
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
        ' Attempt 2 runs only when attempt 1 attached nothing. It looks for a placed even piece
        ' with triangle31_5 dropped on its left, inside the same ±10 px window but centred on the
        ' piece's Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece at Left 100 centres the window on 70. A drop at
                                ' Left 75 gives 75 - 70 = 5 and matches; a drop at Left 59 gives
                                ' -11 and misses.
                                If triangle31_5.Top - ctrl.Top <= 10 And triangle31_5.Top - ctrl.Top >= -10 And triangle31_5.Left - (ctrl.Left - 30) <= 10 And triangle31_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Here the touching edge of the placed piece uses the 'g'
                                    ' name, which must be colour 1 or 4. Its value becomes
                                    ' chiffre2g and is paired with chiffre1d (8) in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The snap puts the piece exactly 30 px left of the
                                        ' matched piece, so the neighbour tests below can compare
                                        ' exactly.
                                        triangle31_5.Top = ctrl.Top
                                        triangle31_5.Left = ctrl.Left - 30
                                        triangle31_5.Enabled = False


                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and this handler
                                        ' never resets it, so it keeps that value through later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        ' A wrong colour sends the piece home and ends the
                                        ' handler, with the same effect as the rejection in
                                        ' attempt 1.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: a placed even piece exactly 30 px further left, whose 'd' colour
            ' must be 3 or 4. Its value becomes chiffre3d for row 2, paired with chiffre1g (2).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour, tested exactly as in attempt 1, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle31_5.Top + 53 = ctrl3.Top And triangle31_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in attempt 1, reached only when attempt 1 found no piece to
            ' attach to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And
                                    Not ctrl4.name = "triangle31_5" Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2g with chiffre1d (8), row 2 pairs chiffre3d with chiffre1g (2),
            ' and row 3 pairs chiffre4h with chiffre1b (2). Each row is ordered by the same
            ' per-operation rules as in attempt 1.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for 'x', drawn the same way as above (1 or 2).
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                ' Row 2 appears only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled, as in attempt 1.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Prefix labels follow the same rule as in attempt 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither horizontal attempt attached the piece. It looks for a
        ' placed even piece with triangle31_5 dropped directly above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 within ±10 means Top is within 10 px of
                                ' ctrl.Top - 53. Example: a piece at Top 300 targets 247; a drop
                                ' at Top 250 gives 250 - 300 + 53 = 3 and matches. Left must also
                                ' be within 10 px of the piece's Left.
                                If triangle31_5.Top - ctrl.Top + 53 <= 10 And triangle31_5.Top - ctrl.Top + 53 >= -10 And triangle31_5.Left - ctrl.Left <= 10 And triangle31_5.Left - ctrl.Left >= -10 Then
                                    ' The placed piece's 'h' colour must be 2 or 4. Its value
                                    ' becomes chiffre2h and is paired in row 1 with this piece's
                                    ' bottom value chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping exactly 53 px above the piece keeps the
                                        ' exact-offset neighbour tests below valid.
                                        triangle31_5.Top = ctrl.Top - 53
                                        triangle31_5.Left = ctrl.Left
                                        triangle31_5.Enabled = False


                                        trg3 = 1
                                    Else
                                        ' A wrong colour sends the piece home and stops, as in the
                                        ' other attempts.
                                        triangle31_5.Top = triangle31_2.Top
                                        triangle31_5.Left = triangle31_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour test, the same as in attempt 2, storing chiffre3d and setting trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_5.Left - 30 = ctrl2.Left And triangle31_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-neighbour test: a placed even piece exactly 30 px further right, whose 'g'
            ' colour must be 1 or 4. A match writes chiffre3g and sets trd3, the same flag the
            ' left-neighbour test sets.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The offset is exact and relies on the snap above.
                                    If triangle31_5.Left + 30 = ctrl3.Left And triangle31_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_5.Top = triangle31_2.Top
                                            triangle31_5.Left = triangle31_2.Left
                                            triangle31_5.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the earlier attempts; it rejects the drop if an odd piece
            ' already occupies this exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_5.Top = ctrl4.Top And triangle31_5.Left = ctrl4.Left And
                                    Not ctrl4.name = "triangle31_5" Then
                                    triangle31_5.Enabled = True
                                    triangle31_5.Top = triangle31_2.Top
                                    triangle31_5.Left = triangle31_2.Left
                                    triangle31_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2h with chiffre1b (2), and row 2 pairs chiffre3d with chiffre1g
            ' (2). No test in this attempt sets trh3, so row 3 depends on the value given at the
            ' start of the handler.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                ' Row 2 appears only when trd3 was set by one of the neighbour tests above.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 reuses chiffre4h and chiffre1b, as in the other attempts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled, as before.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Prefix labels follow the same rule as in the earlier attempts, keyed on trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Every rejected drop has already returned, so reaching here with any trg flag set means
        ' exactly one attachment. compteurtriangle grows by 1 and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt matched, so the drop landed in open space. The piece is sent back to
        ' triangle31_2's position; its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_5.Top = triangle31_2.Top
            triangle31_5.Left = triangle31_2.Left
        End If
    End Sub

End Class
