' Handles the release of the mouse over one draggable triangle piece on a board held in Panel1. A
' right-click swaps the piece for triangle58_4. Any other release tries to snap the piece beside
' or below a piece already placed, trying three anchor positions in turn: 30 px right of, 30 px
' left of, or 53 px above that piece. Each touching side is checked through couleur_triangle and
' its value is read through chiffrage. A mismatch or an overlap sends the piece back to
' triangle58_2's position. A good fit opens a calculseul form with one arithmetic row per matched
' side, built from the shared operation, chiffremultiple and nombrechiffre settings, and adds one
' to compteurtriangle.
Imports System.Drawing.Color
Imports AxTransPicture
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.VBMath
Imports System.Data.OleDb


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when a mouse button is released over triangle58_3. All its work goes through
    ''' module-level state shared with the form: the tr* flags, the chiffre* values, couleur,
    ''' couleur1, chiffre and operation. Each call to couleur_triangle or chiffrage comes right
    ''' after couleur1 or chiffre is assigned, and the result is read right after the call, so that
    ''' order must be kept. Every rejection path ends with Exit Sub, which skips both the calculseul
    ''' form and the counter update at the end.
    ''' </summary>
    Private Sub triangle58_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) _
        Handles triangle58_3.MouseUpEvent


        ' Button value 2 is the right button. The piece is hidden, triangle58_4 is shown and
        ' brought to the front so it draws over overlapping controls, and no snapping is
        ' attempted.
        If e.button = 2 Then
            triangle58_3.Visible = False
            triangle58_4.Visible = True
            triangle58_4.BringToFront()
            Exit Sub

        End If

        ' Button value 1 is the left button, and releasing it ends the drag state held in
        ' _mouseDown. Any other button value falls through to the snapping below without clearing
        ' _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Every flag is reset on each release. trgN marks that anchor attempt N snapped, and trdN
        ' and trhN mark that a side or lower neighbour matched for that attempt. The chiffre*
        ' values are not reset, but they are only read where the matching flag is 1, so stale
        ' values from an earlier drop are not shown.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own values for its g, d and b sides. Each one becomes the partner
        ' operand of the neighbour's value in one row of calculseul.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 8

        ' First anchor attempt. It covers 61 x 3 = 183 names, triangle1_2 to triangle61_6, with
        ' even suffixes only, and scans every control of Panel1 for each name.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' Because the name is rebuilt from the loop counters, a piece takes part only if
                ' its control name follows this exact pattern.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only a placed piece (Enabled False) whose Top lies above socle1.Top
                        ' minus one piece height can serve as an anchor. The neighbour scans
                        ' further down do not apply this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, and couleur1 is the only
                            ' input prepared for it.
                            Call couleur_triangle()

                            ' The dropped piece counts as touching when it lies within 10 px, on
                            ' both axes, of the spot 30 px right of ctrl. Example: ctrl at Left
                            ' 100, Top 200, and the piece dropped at Left 135, Top 195, give
                            ' differences of 5 and -5, so it snaps.
                            If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left + 30) <= 10 And triangle58_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only couleur 2 or 4 accepts the piece. Any other
                                ' value on an in-range piece rejects the whole drop at once, so
                                ' the later anchor attempts are never tried.
                                If couleur = 2 Or couleur = 4 Then


                                    ' chiffrage gets the same "coul…d" key. Its chiffred result is
                                    ' kept in chiffre2d as the first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' Placing the piece at the exact anchor position lets the
                                    ' neighbour scans below compare positions with = instead of a
                                    ' tolerance.
                                    triangle58_3.Top = ctrl.Top
                                    triangle58_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans use to recognise other placed pieces.
                                    triangle58_3.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A rejection puts the piece where triangle58_2 sits. Enabled
                                    ' is not changed on this path, unlike the rejections in the
                                    ' neighbour scans.
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The neighbour scans run only after a successful anchor, because they compare against the
        ' snapped position.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' A neighbour candidate only needs to be placed; no height limit
                            ' applies here.
                            If ctrl2.Enabled = False Then

                                ' The neighbour is read through its g key, for example "coul7_2g"
                                ' for triangle7_2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Exact match only: the neighbour's Left must be 30 px right of
                                ' the snapped piece, on the same Top.
                                If triangle58_3.Left + 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then


                                    ' On this side any couleur from 1 to 4 accepts. Any other
                                    ' value undoes the snap and re-enables the piece so it can be
                                    ' dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        ' Kept for row 2 of the form, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Third scan: a placed piece exactly 53 px below the snapped piece, on the same Left, read
        ' through its h key.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then

                                    ' Below the piece only couleur 3 or 4 matches.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        ' chiffre4h is the lower-neighbour value for all three
                                        ' anchor attempts and feeds row 3.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' A mismatch below undoes the snap in the same way as a
                                        ' side mismatch.
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Overlap check over the odd-suffix names (_1, _3 and _5). It runs even when no anchor was
        ' found, so it also tests the raw drop position.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle58_3 itself. After a snap it is
                            ' disabled and would otherwise match its own position.
                            If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                ' Any placed odd piece at exactly the same spot undoes the drop.
                                ' The check comes before the form and the counter, so a rejected
                                ' drop shows no exercise and is not counted.
                                triangle58_3.Enabled = True
                                triangle58_3.Top = triangle58_2.Top
                                triangle58_3.Left = triangle58_2.Left
                                triangle58_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The exercise form is built only for a first-attempt anchor.
        If trg1 = 1 Then
            Dim a1 = New calculseul
            ' Show is modeless, so the handler keeps running and fills in the labels of the form
            ' that is already visible.
            a1.Show()

            ' operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". For 1 the operand order is
            ' fixed. For 2 and 4 the larger value goes first, so chiffre2d 3 and chiffre1g 1 give
            ' "3 - 1" and never "1 - 3".
            If operation = 1 Then
                a1.chiffre1.Text = chiffre2d
                a1.chiffre2.Text = chiffre1g
                a1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3) and Int gives 1 or 2. That picks one of the two operand orders with
                ' equal odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched, using the same
            ' per-operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    a1.chiffre3.Text = chiffre3g
                    a1.chiffre4.Text = chiffre1d
                    a1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the value from the piece below (chiffre4h) with this piece's own
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    a1.chiffre5.Text = chiffre4h
                    a1.chiffre6.Text = chiffre1b
                    a1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else
                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If
                    a1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else
                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If
                    a1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else
                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If
                    a1.signe3.Text = ":"
                End If
            End If

            ' A row without a matched neighbour shows "/" in both operands and its result box. The
            ' result box is disabled so that no answer can be typed for it.
            If trd1 = 0 Then
                a1.chiffre3.Text = "/"
                a1.chiffre4.Text = "/"
                a1.resultat2.Text = "/"
                a1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                a1.chiffre5.Text = "/"
                a1.chiffre6.Text = "/"
                a1.resultat3.Text = "/"
                a1.resultat3.Enabled = False
            End If

            ' With neither extra row, the total box is disabled too, which leaves row 1 as the
            ' whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                a1.total.Text = "/"
                a1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a multiplier prefix;
            ' nombrechiffre 10 gives "10 x". m3 to m6 are set only for the rows that were filled.
            If chiffremultiple = 1 Then
                a1.m1.Text = nombrechiffre & " x"
                a1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a1.m3.Text = nombrechiffre & " x"
                    a1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a1.m5.Text = nombrechiffre & " x"
                    a1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Second anchor attempt, reached only when the first found nothing in range. The piece
        ' goes 30 px left of a placed piece, which is read through its g key.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same placed-and-above-socle1 test as the first attempt limits
                            ' the possible anchors.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Same ±10 px tolerance, now centred on ctrl.Left - 30. With
                                ' ctrl.Left 100 the target is 70, so any Left from 60 to 80 snaps,
                                ' provided Top is also within 10 px.
                                If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left - 30) <= 10 And triangle58_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' On this side any couleur from 1 to 4 accepts the piece.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        ' The neighbour's g value becomes the first operand of row
                                        ' 1 for this attempt.
                                        chiffre2g = chiffreg

                                        triangle58_3.Top = ctrl.Top
                                        triangle58_3.Left = ctrl.Left - 30
                                        triangle58_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here and is not reset anywhere in
                                        ' this handler.
                                        gauche = 1

                                    Else
                                        ' The rejection works as in the first attempt: the piece
                                        ' goes back to triangle58_2 and the handler ends.
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Neighbour scans for the second attempt, run only after it snapped.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' The d neighbour is looked for exactly 30 px left of the
                                    ' snapped piece, on the same Top.
                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then

                                        ' Only couleur 2 or 4 matches. A match stores chiffre3d
                                        ' and sets trd2.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()

                                    ' The piece below follows the same rule as in the first
                                    ' attempt: 53 px down, h key, couleur 3 or 4.
                                    If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The overlap check runs again because this branch may have moved the piece.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' The form for the second attempt swaps the pairing used by a1: chiffre2g goes with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim a2 = New calculseul
                a2.Show()

                ' The sign and ordering rules are the same as for a1. The larger value leads for
                ' "-" and ":", and a random order is used for "x".
                If operation = 1 Then
                    a2.chiffre1.Text = chiffre2g
                    a2.chiffre2.Text = chiffre1d
                    a2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = ":"
                End If

                ' Row 2 appears only when the left-hand d neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre3.Text = chiffre3d
                        a2.chiffre4.Text = chiffre1g
                        a2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre5.Text = chiffre4h
                        a2.chiffre6.Text = chiffre1b
                        a2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b
                        Else
                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h
                        End If
                        a2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b
                        Else
                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h
                        End If
                        a2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b
                        Else
                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h
                        End If
                        a2.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and disabled boxes follow the same rules as for a1, keyed
                ' on trd2 and trh2.
                If trd2 = 0 Then
                    a2.chiffre3.Text = "/"
                    a2.chiffre4.Text = "/"
                    a2.resultat2.Text = "/"
                    a2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    a2.chiffre5.Text = "/"
                    a2.chiffre6.Text = "/"
                    a2.resultat3.Text = "/"
                    a2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    a2.total.Text = "/"
                    a2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    a2.m1.Text = nombrechiffre & " x"
                    a2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        a2.m3.Text = nombrechiffre & " x"
                        a2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        a2.m5.Text = nombrechiffre & " x"
                        a2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' Third anchor attempt, reached only when both side attempts found nothing in range. The
        ' piece goes 53 px above a placed piece, which is read through its h key.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' The tolerance is centred on ctrl.Top - 53. Example: ctrl.Top 200
                                ' and the piece at Top 150 give 150 - 200 + 53 = 3, which is
                                ' inside ±10, so the piece snaps to Top 147 with ctrl's Left.
                                If triangle58_3.Top - ctrl.Top + 53 <= 10 And triangle58_3.Top - ctrl.Top + 53 >= -10 And triangle58_3.Left - ctrl.Left <= 10 And triangle58_3.Left - ctrl.Left >= -10 Then

                                    ' From below, only couleur 3 or 4 accepts the piece.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()

                                        chiffre2h = chiffreh

                                        triangle58_3.Top = ctrl.Top - 53
                                        triangle58_3.Left = ctrl.Left
                                        triangle58_3.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Left-hand d neighbour, exactly 30 px to the left. A match sets chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Right-hand g neighbour, exactly 30 px to the right, accepting couleur 1 to 4. A
            ' match stores chiffre3g and sets the same trd3 flag as the left-hand scan.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle58_3.Left + 30 = ctrl3.Left And triangle58_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' Overlap check for the third attempt, with the same rules as before.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' In the form for the third attempt, row 1 pairs chiffre2h with chiffre1b, and row 2
            ' pairs chiffre3d with chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
                Dim a3 = New calculseul
                a3.Show()

                If operation = 1 Then
                    a3.chiffre1.Text = chiffre2h
                    a3.chiffre2.Text = chiffre1b
                    a3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b
                    Else
                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h
                    End If
                    a3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b
                    Else
                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h
                    End If
                    a3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b
                    Else
                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h
                    End If
                    a3.signe1.Text = ":"
                End If

                ' Row 2 uses the same sign and ordering rules as the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre3.Text = chiffre3d
                        a3.chiffre4.Text = chiffre1g
                        a3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre5.Text = chiffre4h
                        a3.chiffre6.Text = chiffre1b
                        a3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b
                        Else
                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h
                        End If
                        a3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b
                        Else
                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h
                        End If
                        a3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b
                        Else
                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h
                        End If
                        a3.signe3.Text = ":"
                    End If
                End If


                ' Placeholders for the missing rows, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    a3.chiffre3.Text = "/"
                    a3.chiffre4.Text = "/"
                    a3.resultat2.Text = "/"
                    a3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    a3.chiffre5.Text = "/"
                    a3.chiffre6.Text = "/"
                    a3.resultat3.Text = "/"
                    a3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    a3.total.Text = "/"
                    a3.total.Enabled = False
                End If


                ' Multiplier prefixes are added only for the rows that were filled.
                If chiffremultiple = 1 Then
                    a3.m1.Text = nombrechiffre & " x"
                    a3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        a3.m3.Text = nombrechiffre & " x"
                        a3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        a3.m5.Text = nombrechiffre & " x"
                        a3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If




        ' compteurtriangle counts drops that reached any anchor and passed every check. compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' A release that found no anchor in range returns the piece to triangle58_2's position.
        ' Enabled is not touched here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_3.Top = triangle58_2.Top
            triangle58_3.Left = triangle58_2.Left

        End If


    End Sub


End Class
