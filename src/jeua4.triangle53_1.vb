' Handles the mouse release on the draggable piece triangle53_1 inside Panel1. A right-button
' release swaps the piece for triangle53_2. Any other release tries to snap the piece against an
' already placed piece. It tries three positions in a fixed order: to the right of a placed piece,
' to its left, then above it. The first one that matches wins. Once snapped, the handler checks
' which other placed pieces now touch it, through the shared helpers couleur_triangle() and
' chiffrage() and the class fields they read and write. It then opens a calculseul form that shows
' the paired numbers and the chosen operation, and adds one to a counter. If nothing fits, or a
' neighbour or an overlap is rejected, the piece goes back to the position of triangle53_2.
Option Explicit On
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts share one pattern. First a tolerant scan looks for a placed
    ''' piece to snap against. Then exact-position scans look for side and bottom neighbours, then a
    ''' scan checks for overlaps, and last the calculation form is filled. Every rejection path ends
    ''' with Exit Sub, so a rejected drop never reaches the counter update at the end.
    ''' </summary>
    Private Sub triangle53_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_1.MouseUpEvent
        ' Right button hides this piece and shows triangle53_2 in front. The placement code below
        ' does not run after a right release.
        If e.button = 2 Then
            triangle53_1.Visible = False
            triangle53_2.Visible = True
            triangle53_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle or other button release still runs all
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These are class fields, not locals, so they must be zeroed on every release. Otherwise a
        ' value left over from an earlier drop would add rows to the form or skip later attempts.
        ' The digit is the attempt number. trg marks that the piece snapped in that attempt, trd
        ' that a side neighbour was paired, and trh that a piece below was paired.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers, fixed for triangle53_1. They are always the second member of
        ' each pair written into the calculation form: chiffre1g or chiffre1d for the side pairs
        ' and chiffre1b for the bottom pair.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 4
        ' Attempt 1 snaps the piece to the right of a placed piece. Only names with an even second
        ' index are built, triangle1_2 through triangle61_6. Each name is found by walking all of
        ' Panel1.Controls, so the search does 61 × 3 full passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Disabled is how this handler marks a placed piece (see the snap below).
                        ' Pieces too low are ignored. For example, if socle1.Top were 500 and
                        ' triangle1_1.Height 53, only candidates with Top below 447 would count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 keeps the
                            ' rest of the name. For triangle12_4, couleur1 becomes "coul12_4d".
                            ' The suffix letter selects the side being queried: d, g or h.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call. The call must follow the
                            ' assignment of couleur1 above, or it would use the key from the
                            ' previous candidate.
                            couleur_triangle()
                            ' The drop is accepted within ±10 pixels of the spot 30 pixels right
                            ' of the candidate. With the candidate at Left 200 and Top 100, a drop
                            ' at Left 236 and Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, so
                            ' both are in range and the piece snaps to Left 230, Top 100.
                            If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And (triangle53_1.Left) - (ctrl.Left + 30) <= 10 And (triangle53_1.Left) - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur outside 1–4 rejects the drop outright. The piece is
                                ' sent back, and the loop stops without trying the later attempts.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage() takes its key from chiffre, built with the same
                                    ' suffix as couleur1. The result for a d key is read from
                                    ' chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The snap sets exact coordinates. This is what lets the
                                    ' neighbour and overlap scans below use strict equality
                                    ' instead of a tolerance.
                                    triangle53_1.Top = ctrl.Top
                                    triangle53_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way this
                                    ' handler recognises other placed pieces.
                                    triangle53_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The rejected piece goes back to wherever triangle53_2
                                    ' currently sits. Enabled is not touched here, because on this
                                    ' path the piece has not been disabled yet.
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' With the piece snapped, look for a placed piece that touches its right edge exactly:
        ' same Top, Left 30 pixels further right.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then
                                ' The g suffix asks for the candidate's left-side value, the side
                                ' facing this piece.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle53_1.Left + 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                    ' Only couleur 3 or 4 is accepted on this side. Any other
                                    ' value undoes the whole placement.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        ' chiffre3g holds the neighbour's number and trd1 turns on
                                        ' the second row of the form.
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so a rejection must
                                        ' enable it again. Otherwise the piece would stay marked
                                        ' as placed at its home position.
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Look for a placed piece directly below: same Left, Top exactly 53 pixels lower. For
        ' example, at Top 100 only a candidate at Top 153 matches.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                    ' Only couleur 1 or 4 is accepted for the piece below. Its
                                    ' number goes to chiffre4h and turns on row three.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' Overlap check over the odd-indexed names, which include this piece's own family. It runs
        ' whether or not attempt 1 snapped. A placed piece at exactly the same Top and Left sends
        ' this piece home.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is needed because this piece is itself disabled
                            ' after a snap and would always match its own position.
                            If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                triangle53_1.Enabled = True
                                triangle53_1.Top = triangle53_2.Top
                                triangle53_1.Left = triangle53_2.Left
                                triangle53_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The form is built only when attempt 1 snapped. Because of the Exit Sub paths above,
        ' reaching this point means every neighbour found was accepted.
        If trg1 = 1 Then

            ' A new calculseul is created and shown on each successful drop. Earlier windows are
            ' not reused.
            Dim calcul = New calculseul
            calcul.Show()

            ' Row 1 pairs the snapped-to piece's value with this piece's. operation selects the
            ' sign: 1 +, 2 −, 3 x, 4 :. Any other value leaves the operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For − and :, whichever value compares greater goes first. With chiffre1g fixed
                ' at 1, the dropped-on value goes first only if it compares greater than 1;
                ' otherwise 1 goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize() reseeds from the timer. Rnd() returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. For example, 0.7 gives 2.4, so
                ' mul is 2 and the operands are swapped.
                Randomize()
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was paired. The rules are the same
            ' as in row 1, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the piece below (chiffre4h) with this piece's bottom value chiffre1b,
            ' under the same per-operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" in both operands and the result, and the result box
            ' is disabled so nothing can be typed there.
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
            ' The total is disabled only when both optional rows are empty. Row 1 always exists in
            ' this branch.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets the prefix nombrechiffre & " x" on
            ' both operands. Rows left as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 did not snap. It snaps the piece to the left of a
        ' placed piece, so the target Left is 30 pixels less than the candidate's.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The g suffix asks for the candidate's left-side value, the side
                                ' this piece now touches.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same ±10 tolerance as attempt 1. With the candidate at Left 200,
                                ' a drop anywhere from Left 160 to 180 snaps to Left 170.
                                If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And (triangle53_1.Left) - (ctrl.Left - 30) <= 10 And (triangle53_1.Left) - (ctrl.Left - 30) >= -10 Then
                                    ' As on the right-neighbour side of attempt 1, only couleur 3
                                    ' or 4 is accepted against a left side.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle53_1.Top = ctrl.Top
                                        triangle53_1.Left = ctrl.Left - 30
                                        triangle53_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, marking that the
                                        ' piece was placed on the left of another. Nothing else in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Having snapped, look for a placed piece touching this piece's left edge exactly:
            ' Left 30 pixels less and same Top. This is a different piece from the one just
            ' snapped to, which sits 30 to the right.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        ' Any couleur from 1 to 4 is accepted for the d side, as
                                        ' in the first snap of attempt 1.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The check for a piece below is the same as in attempt 1: same Left, Top + 53,
            ' couleur 1 or 4, filling chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after attempt 2, with the same odd-index names and the
            ' same self-exclusion. A coincident placed piece sends this piece home.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The form for attempt 2 pairs the left-side numbers the other way round. Row 1 is
            ' chiffre2g against chiffre1d and row 2 is chiffre3d against chiffre1g. Row 3 is the
            ' same as in attempt 1.
            If trg2 = 1 Then

                Dim calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side snap worked. It places the piece on top of a
        ' placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 compares against a spot 53 pixels above the candidate.
                                ' With the candidate at Top 300 and Left 120, a drop at Top 250
                                ' and Left 125 gives 250 − 300 + 53 = 3 and 125 − 120 = 5, so it
                                ' snaps to Top 247, Left 120.
                                If triangle53_1.Top - ctrl.Top + 53 <= 10 And triangle53_1.Top - ctrl.Top + 53 >= -10 And (triangle53_1.Left) - ctrl.Left <= 10 And (triangle53_1.Left) - ctrl.Left >= -10 Then
                                    ' The h key asks for the candidate's top value. As with the
                                    ' bottom checks, only couleur 1 or 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle53_1.Top = ctrl.Top - 53
                                        triangle53_1.Left = ctrl.Left
                                        triangle53_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After stacking, look for a placed piece touching this piece's left edge exactly,
            ' using the d key and accepting couleur 1–4. Its number goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Look for a placed piece touching this piece's right edge exactly, using the g key
            ' and accepting only couleur 3 or 4. Its number goes to chiffre3g, and trd3 is set in
            ' the same way as for a left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle53_1.Left + 30 = ctrl3.Left And triangle53_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap check runs again after attempt 3. A piece already placed at the stacked
            ' position sends this one home.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Row 1 of this form pairs the lower piece's top value chiffre2h with this piece's
            ' bottom value chiffre1b. Row 2 uses chiffre3d against chiffre1g.
            If trg3 = 1 Then

                Dim calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1, using the same chiffre4h-against-chiffre1b
                ' rules as the earlier attempts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' As in the earlier forms, missing rows become "/" with the result box disabled,
                ' and the total is disabled when rows 2 and 3 are both empty.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Only a successful snap in one of the three attempts counts. Every rejection path has
        ' already left with Exit Sub, so a returned piece never increments compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped, so the piece is returned to triangle53_2's position. Enabled is left
        ' unchanged, because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_1.Top = triangle53_2.Top
            triangle53_1.Left = triangle53_2.Left

        End If
    End Sub
End Class
