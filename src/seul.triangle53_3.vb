' Handles the release of the draggable triangle53_3 piece on the board. A right click swaps it for
' triangle53_4, and a left release tries to snap it next to a piece already placed in Panel1.
' Three placements are tried in order: to the right of a placed piece, to its left, then on top of
' it. Each is followed by exact-position checks for further neighbours, an overlap check and, on
' success, a new calculseul window with one arithmetic row per touching edge. Pieces are found by
' building names of the form triangleN_M and scanning Panel1.Controls, and edge colours and
' numbers pass through the shared fields couleur1/couleur and chiffre with couleur_triangle and
' chiffrage. Any refused colour or overlap puts the piece back at triangle53_2's position and ends
' the handler early, so the counter only grows after a complete placement.
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle53_3. The trg/trd/trh fields record what touched
    ''' during this call. Their order matters: the left and top attempts only run when the earlier
    ''' attempts found nothing.
    ''' </summary>
    Private Sub triangle53_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle53_3.MouseUpEvent

        ' e.button 1 is the left button and 2 the right button. The handler returns after the swap
        ' to triangle53_4, so the snapping below does not run.
        If e.button = 2 Then
            triangle53_3.Visible = False
            triangle53_4.Visible = True
            triangle53_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' falls through to the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are fields, so they are reset on each release or they would carry over
        ' from a previous drop. The digit names the attempt (right of, left of, on top of a
        ' piece). trg marks the main snap, trd a side neighbour found at exactly 30 px, and trh
        ' the piece found exactly 53 px below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers on this piece's own edges. Each row of the calculation pairs
        ' one of them with the number read from the touching piece's edge, e.g. chiffre1g with the
        ' other piece's d edge when snapping to its right.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 1

        ' First attempt: place this piece to the right of a placed piece. Candidates are the names
        ' triangleA_B with A from 1 to 61 and B in 2, 4, 6. For each name the whole
        ' Panel1.Controls collection is scanned, so a name with no matching control is simply
        ' skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as already placed. Only those whose top
                        ' lies above socle1.Top minus one triangle height count as snap targets
                        ' here. The neighbour scans further down apply no such height limit.
                        If ctrl.Enabled = False And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur is read right after couleur_triangle, so that call must
                            ' leave in couleur the value for the name in couleur1. It runs for
                            ' every placed candidate, even those out of range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 px on each axis around the spot 30 px right of
                            ' the candidate, at the same top. Example: candidate at Left 200, Top
                            ' 100 and piece dropped at Left 236, Top 95 gives differences 6 and
                            ' -5, so the piece snaps to Left 230, Top 100.
                            If (triangle53_3.Top - ctrl.Top) <= 10 And (triangle53_3.Top - ctrl.Top) >= -10 And (triangle53_3.Left - (ctrl.Left + 30)) <= 10 And (triangle53_3.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colour codes 1 and 4 on the candidate's d edge accept this
                                ' piece.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name placed in chiffre. For a d
                                    ' edge its number is collected from chiffred, just as g edges
                                    ' use chiffreg and h edges chiffreh further down.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle53_3.Top = ctrl.Top
                                    triangle53_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The disabled state
                                    ' is exactly what the candidate, neighbour and overlap scans
                                    ' look for on other pieces.
                                    triangle53_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle53_2's
                                    ' position and ends the handler, so no window opens and the
                                    ' counter is left unchanged.
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed piece exactly 30 px further right at the same
        ' top. Equality is exact because the snap has already set this piece's position from a
        ' placed piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right-hand neighbour's g edge accepts any colour code from 1
                                ' to 4, and its number is stored in chiffre3g for row 2.
                                If (triangle53_3.Left + 30) = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Refusing a neighbour undoes the snap. The piece is
                                        ' re-enabled because the snap had disabled it, and the
                                        ' handler ends before any window or count.
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Last neighbour check for this attempt: a placed piece exactly 53 px below at the same
        ' left. Its h edge must carry colour code 3 or 4, and its number goes to chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle53_3.Top + 53) = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        triangle53_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

       

        'une fois on a touché, on va changé le calcul 
        For h = 1 To 61
            ' Overlap check over the odd-suffix pieces (1, 3, 5). If a placed one sits at exactly
            ' this piece's position, the drop is refused. The check runs even when no snap
            ' happened, and its Exit Sub also skips the two later placement attempts and the
            ' counter update.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' triangle53_3 also has an odd suffix.
                            If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And ctrl4.Name <> "triangle53_3" Then
                                triangle53_3.Enabled = True
                                triangle53_3.Top = triangle53_2.Top
                                triangle53_3.Left = triangle53_2.Left
                                triangle53_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A successful snap opens a fresh calculseul window, starts Timer2 and sets valide.Text to
        ' "1". The window's fields are filled after Show, on the form already on screen.
        If trg1 = 1 Then
            'par rapport au sens du triangle 
            Dim calculd53 As New calculseul
            calculd53.Show()
            Timer2.Enabled = True


            valide.Text = "1"



            ' Row 1 pairs the snapped piece's chiffre2d with chiffre1g. Addition keeps that order;
            ' subtraction and division put the larger value first, so 7 and 4 give "7 - 4";
            ' multiplication picks the order at random. An operation value outside 1 to 4 leaves
            ' the row's numbers and sign unset.
            If operation = 1 Then
                calculd53.chiffre1.Text = chiffre2d
                calculd53.chiffre2.Text = chiffre1g
                calculd53.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal, the Else branch runs, which gives the same row
                ' either way.
                If chiffre2d > chiffre1g Then
                    calculd53.chiffre1.Text = chiffre2d
                    calculd53.chiffre2.Text = chiffre1g
                Else
                    calculd53.chiffre1.Text = chiffre1g
                    calculd53.chiffre2.Text = chiffre2d
                End If
                calculd53.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds before each draw. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2 with roughly even odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculd53.chiffre1.Text = chiffre2d
                    calculd53.chiffre2.Text = chiffre1g
                Else
                    calculd53.chiffre1.Text = chiffre1g
                    calculd53.chiffre2.Text = chiffre2d
                End If
                calculd53.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculd53.chiffre1.Text = chiffre2d
                    calculd53.chiffre2.Text = chiffre1g
                Else
                    calculd53.chiffre1.Text = chiffre1g
                    calculd53.chiffre2.Text = chiffre2d
                End If
                calculd53.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculd53.chiffre3.Text = chiffre3g
                    calculd53.chiffre4.Text = chiffre1d
                    calculd53.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculd53.chiffre3.Text = chiffre3g
                        calculd53.chiffre4.Text = chiffre1d
                    Else
                        calculd53.chiffre3.Text = chiffre1d
                        calculd53.chiffre4.Text = chiffre3g
                    End If
                    calculd53.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd53.chiffre3.Text = chiffre3g
                        calculd53.chiffre4.Text = chiffre1d
                    Else
                        calculd53.chiffre3.Text = chiffre1d
                        calculd53.chiffre4.Text = chiffre3g
                    End If
                    calculd53.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculd53.chiffre3.Text = chiffre3g
                        calculd53.chiffre4.Text = chiffre1d
                    Else
                        calculd53.chiffre3.Text = chiffre1d
                        calculd53.chiffre4.Text = chiffre3g
                    End If
                    calculd53.signe2.Text = ":"
                End If
            End If
            ' Row 3 applies the same rules to the piece below, pairing chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculd53.chiffre5.Text = chiffre4h
                    calculd53.chiffre6.Text = chiffre1b
                    calculd53.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculd53.chiffre5.Text = chiffre4h
                        calculd53.chiffre6.Text = chiffre1b
                    Else
                        calculd53.chiffre5.Text = chiffre1b
                        calculd53.chiffre6.Text = chiffre4h
                    End If
                    calculd53.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd53.chiffre5.Text = chiffre4h
                        calculd53.chiffre6.Text = chiffre1b
                    Else
                        calculd53.chiffre5.Text = chiffre1b
                        calculd53.chiffre6.Text = chiffre4h
                    End If
                    calculd53.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculd53.chiffre5.Text = chiffre4h
                        calculd53.chiffre6.Text = chiffre1b
                    Else
                        calculd53.chiffre5.Text = chiffre1b
                        calculd53.chiffre6.Text = chiffre4h
                    End If
                    calculd53.signe3.Text = ":"
                End If
            End If

            ' A row with no touching neighbour shows "/" in both operands and its result box, and
            ' that box is disabled so only the existing rows take an answer.
            If trd1 = 0 Then
                calculd53.chiffre3.Text = "/"
                calculd53.chiffre4.Text = "/"
                calculd53.resultat2.Text = "/"
                calculd53.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculd53.chiffre5.Text = "/"
                calculd53.chiffre6.Text = "/"
                calculd53.resultat3.Text = "/"
                calculd53.resultat3.Enabled = False
            End If

            ' With neither extra row present there is nothing to add up, so the total box is shown
            ' as "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculd53.total.Text = "/"
                calculd53.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". Labels of absent rows are left as they are.
            If chiffremultiple = 1 Then
                calculd53.m1.Text = nombrechiffre & " x"
                calculd53.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculd53.m3.Text = nombrechiffre & " x"
                    calculd53.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculd53.m5.Text = nombrechiffre & " x"
                    calculd53.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If 'fin trg1



        ' Second attempt, reached only when the first found nothing: place this piece to the left
        ' of a placed piece. The target spot is 30 px left of the candidate, with the same 10 px
        ' tolerance and the same height limit.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 300, Top 100 and piece dropped at
                                ' Left 262, Top 104 gives differences -8 and 4, so the piece snaps
                                ' to Left 270, Top 100.
                                If (triangle53_3.Top - ctrl.Top) <= 10 And (triangle53_3.Top - ctrl.Top) >= -10 And (triangle53_3.Left - (ctrl.Left - 30)) <= 10 And (triangle53_3.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' Here the candidate's g edge is read and accepts codes 1 to
                                    ' 4. Its number becomes chiffre2g, paired with chiffre1d in
                                    ' row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_3.Top = ctrl.Top
                                        triangle53_3.Left = ctrl.Left - 30
                                        triangle53_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' After the left snap, a placed piece exactly 30 px further left must offer colour
            ' code 1 or 4 on its d edge. Its number goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle53_3.Left - 30) = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a piece below works as in the first attempt: exactly 53 px lower at
            ' the same left, colour 3 or 4, number into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle53_3.Top + 53) = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'une fois on a touché, on va changé le calcul 
            For h = 1 To 61
                ' Overlap check for the position set by the left snap, with the same early exit as
                ' before.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And ctrl4.Name <> "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for the left snap. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. Each row uses
            ' the ordering rules of the first attempt.
            If trg2 = 1 Then
                'par rapport au sens du triangle 
                Dim calculd53 As New calculseul
                calculd53.Show()
                Timer2.Enabled = True


                valide.Text = "1"




                If operation = 1 Then
                    calculd53.chiffre1.Text = chiffre2g
                    calculd53.chiffre2.Text = chiffre1d
                    calculd53.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculd53.chiffre1.Text = chiffre2g
                        calculd53.chiffre2.Text = chiffre1d
                    Else
                        calculd53.chiffre1.Text = chiffre1d
                        calculd53.chiffre2.Text = chiffre2g
                    End If
                    calculd53.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd53.chiffre1.Text = chiffre2g
                        calculd53.chiffre2.Text = chiffre1d
                    Else
                        calculd53.chiffre1.Text = chiffre1d
                        calculd53.chiffre2.Text = chiffre2g
                    End If
                    calculd53.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculd53.chiffre1.Text = chiffre2g
                        calculd53.chiffre2.Text = chiffre1d
                    Else
                        calculd53.chiffre1.Text = chiffre1d
                        calculd53.chiffre2.Text = chiffre2g
                    End If
                    calculd53.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculd53.chiffre3.Text = chiffre3d
                        calculd53.chiffre4.Text = chiffre1g
                        calculd53.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculd53.chiffre5.Text = chiffre4h
                        calculd53.chiffre6.Text = chiffre1b
                        calculd53.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = ":"
                    End If
                End If

                ' Absent rows and, when both extra rows are absent, the total are shown as "/" and
                ' disabled, as in the first attempt.
                If trd2 = 0 Then
                    calculd53.chiffre3.Text = "/"
                    calculd53.chiffre4.Text = "/"
                    calculd53.resultat2.Text = "/"
                    calculd53.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculd53.chiffre5.Text = "/"
                    calculd53.chiffre6.Text = "/"
                    calculd53.resultat3.Text = "/"
                    calculd53.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculd53.total.Text = "/"
                    calculd53.total.Enabled = False
                End If

                ' Operand labels get nombrechiffre and " x" only for rows that exist, as in the
                ' first attempt.
                If chiffremultiple = 1 Then
                    calculd53.m1.Text = nombrechiffre & " x"
                    calculd53.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculd53.m3.Text = nombrechiffre & " x"
                        calculd53.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculd53.m5.Text = nombrechiffre & " x"
                        calculd53.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If 'fin trg2

        End If  'fin trg1



        ' Third attempt, only when neither side snap happened: place this piece on top of a placed
        ' piece, 53 px above it at the same left, again with the 10 px tolerance.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' triangle53_3.Top - ctrl.Top + 53 is the distance from the target
                                ' top ctrl.Top - 53. Example: candidate at Top 300 and piece
                                ' dropped at Top 250 gives 250 - 300 + 53 = 3, inside the
                                ' tolerance, so the piece moves to Top 247.
                                If (triangle53_3.Top - ctrl.Top + 53) <= 10 And (triangle53_3.Top - ctrl.Top + 53) >= -10 And (triangle53_3.Left - ctrl.Left) <= 10 And (triangle53_3.Left - ctrl.Left) >= -10 Then
                                    ' The candidate's h edge must carry colour code 3 or 4, the
                                    ' same codes the below-neighbour checks accept. Its number
                                    ' becomes chiffre2h, paired with chiffre1b in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle53_3.Top = ctrl.Top - 53
                                        triangle53_3.Left = ctrl.Left
                                        triangle53_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next


            ' From the top position, a placed piece exactly 30 px to the left is checked on its d
            ' edge with codes 1 or 4. Its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle53_3.Left - 30) = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then a placed piece exactly 30 px to the right is checked on its g edge, accepting
            ' codes 1 to 4. Any other code undoes the snap, re-enables the piece and ends the
            ' handler.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle53_3.Left + 30) = ctrl3.Left And triangle53_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'une fois on a touché, on va changé le calcul 
            For h = 1 To 61
                ' Overlap check for the position set by the top snap. A match refuses the drop
                ' before any window opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left And ctrl4.Name <> "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the top snap. Row 1 pairs chiffre2h with chiffre1b, and row 2, when trd3
            ' is set, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                'par rapport au sens du triangle 
                Dim calculd53 As New calculseul
                calculd53.Show()
                Timer2.Enabled = True


                valide.Text = "1"


                If operation = 1 Then
                    calculd53.chiffre1.Text = chiffre2h
                    calculd53.chiffre2.Text = chiffre1b
                    calculd53.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculd53.chiffre1.Text = chiffre2h
                        calculd53.chiffre2.Text = chiffre1b
                    Else
                        calculd53.chiffre1.Text = chiffre1b
                        calculd53.chiffre2.Text = chiffre2h
                    End If
                    calculd53.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculd53.chiffre1.Text = chiffre2h
                        calculd53.chiffre2.Text = chiffre1b
                    Else
                        calculd53.chiffre1.Text = chiffre1b
                        calculd53.chiffre2.Text = chiffre2h
                    End If
                    calculd53.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculd53.chiffre1.Text = chiffre2h
                        calculd53.chiffre2.Text = chiffre1b
                    Else
                        calculd53.chiffre1.Text = chiffre1b
                        calculd53.chiffre2.Text = chiffre2h
                    End If
                    calculd53.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculd53.chiffre3.Text = chiffre3d
                        calculd53.chiffre4.Text = chiffre1g
                        calculd53.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculd53.chiffre3.Text = chiffre3d
                            calculd53.chiffre4.Text = chiffre1g
                        Else
                            calculd53.chiffre3.Text = chiffre1g
                            calculd53.chiffre4.Text = chiffre3d
                        End If
                        calculd53.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculd53.chiffre5.Text = chiffre4h
                        calculd53.chiffre6.Text = chiffre1b
                        calculd53.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculd53.chiffre5.Text = chiffre4h
                            calculd53.chiffre6.Text = chiffre1b
                        Else
                            calculd53.chiffre5.Text = chiffre1b
                            calculd53.chiffre6.Text = chiffre4h
                        End If
                        calculd53.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour flag are blanked with "/" and their result boxes
                ' disabled, and the total is disabled when neither extra row exists.
                If trd3 = 0 Then
                    calculd53.chiffre3.Text = "/"
                    calculd53.chiffre4.Text = "/"
                    calculd53.resultat2.Text = "/"
                    calculd53.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculd53.chiffre5.Text = "/"
                    calculd53.chiffre6.Text = "/"
                    calculd53.resultat3.Text = "/"
                    calculd53.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculd53.total.Text = "/"
                    calculd53.total.Enabled = False
                End If

                ' The nombrechiffre labels follow the same per-row rule as in the other two
                ' attempts.
                If chiffremultiple = 1 Then
                    calculd53.m1.Text = nombrechiffre & " x"
                    calculd53.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculd53.m3.Text = nombrechiffre & " x"
                        calculd53.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculd53.m5.Text = nombrechiffre & " x"
                        calculd53.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If 'fin trg3
        End If 'fin pour touché la case en haut

        ' Only a release that passed every check reaches this point with a flag set. So
        ' compteurtriangle counts completed placements, and its value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the piece returns to triangle53_2's position, the same spot every
        ' refusal above uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_3.Top = triangle53_2.Top
            triangle53_3.Left = triangle53_2.Left
        End If


    End Sub


End Class
