Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle54_5. Nothing here checks that the piece was
    ''' dragged first, so a plain click also goes through the whole placement search at the piece's
    ''' current position.
    ''' </summary>
    Private Sub triangle54_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_5.MouseUpEvent
        ' A button value of 2 only swaps the visible piece: triangle54_5 is hidden, triangle54_6
        ' is shown and raised above the other controls, and placement is skipped entirely.
        If e.button = 2 Then
            triangle54_5.Visible = False
            triangle54_6.Visible = True
            triangle54_6.BringToFront()
            Exit Sub
        End If

        ' A button value of 1 clears the shared _mouseDown flag. Other values besides 2 leave that
        ' flag alone but still continue to placement below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are class fields, so they are zeroed on every drop; otherwise a success
        ' from an earlier drop would open a form or bump the counter for this one. trgN marks that
        ' attempt N snapped to an anchor, and trdN and trhN mark that a further neighbour was
        ' accepted for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'tous les cas où l'on pose le triangle au centre-------------------------
        chiffre1g = 3
        ' Fixed numbers carried by triangle54_5 itself: chiffre1g is 3, chiffre1d is 9 and
        ' chiffre1b is 2. In the calculseul form they are paired with the number read from each
        ' accepted neighbour.
        chiffre1d = 9
        chiffre1b = 2
        ' Attempt 1 builds every name triangleA_B with A from 1 to 61 and B in 2, 4 or 6, then
        ' scans Panel1's controls for that name, so odd-suffixed pieces are never anchors. The
        ' loops do not stop after a snap, so later candidates are compared with the already
        ' snapped position, and the last match sets chiffre2d.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed, and this handler itself disables
                        ' triangle54_5 when it snaps. Pieces whose Top is not above socle1.Top
                        ' minus triangle1_1.Height are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur_triangle is called with
                            ' couleur1 set, and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a tolerance of ±10 on each axis, measured against a
                            ' slot 30 to the right of the anchor. Example: an anchor at Left 100,
                            ' Top 200 and a drop at Left 136, Top 193 give 136 - 130 = 6 and 193 -
                            ' 200 = -7, both in range, so the piece moves to Left 130, Top 200.
                            If triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10 And triangle54_5.Left - (ctrl.Left + 30) <= 10 And triangle54_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's colour must be 3 or 4. Any other value cancels the
                                ' drop at once by moving the piece onto triangle54_2's position;
                                ' unlike the later rejections, this one does not reset Enabled.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the anchor's d side,
                                    ' and chiffred is read after it as this row's first operand.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle54_5.Top = ctrl.Top
                                    triangle54_5.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed, which is the
                                    ' same test every search in this handler uses to recognise
                                    ' placed pieces.
                                    triangle54_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Side-neighbour check for attempt 1. Unlike the anchor search, it needs an exact match
        ' (Left + 30, same Top) with no tolerance and no socle1 limit, and the neighbour's g
        ' colour must be 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle54_5.Left + 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the snap: the piece returns
                                        ' onto triangle54_2's position and is enabled again, since
                                        ' it was disabled when it snapped.
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a disabled piece exactly 53 below at the same Left. Any h colour from 1 to 4
        ' is accepted; any other value rejects the drop in the same way and restores Enabled.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over odd-suffixed pieces (B = 1, 3 or 5): if a placed one sits at exactly
        ' the same Top and Left, the drop is undone. The name test stops the now-disabled
        ' triangle54_5 from matching itself. This check runs even when attempt 1 found nothing,
        ' using the unsnapped drop position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                triangle54_5.Enabled = True
                                triangle54_5.Top = triangle54_2.Top
                                triangle54_5.Left = triangle54_2.Left
                                triangle54_5.Enabled = True
                                Exit Sub 'arret de la recherche du triangle au lieu du clic
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul instance is opened for each successful snap. Show does not block, and
        ' the labels are filled after the call.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the arithmetic: 1 adds in a fixed order, 2 subtracts with the larger
            ' value first, 3 multiplies in a random order and 4 divides with the larger value
            ' first.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 4 and chiffre1g = 3 give the row 4 - 3, while chiffre2d = 2
                ' gives 3 - 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) yields 1 or 2. With 1 the
                ' neighbour's number comes first; with 2 the pair is swapped. Randomize reseeds
                ' from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then



                ' Division also puts the larger number first; for 9 and 3 the row reads 9 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

        ' The second row is filled only when the side neighbour was accepted. It pairs chiffre3g
        ' with chiffre1d under the same ordering rules as the first row.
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
                mul = Int(2 * Rnd() + 1)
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

        ' The third row pairs the number of the piece 53 below (chiffre4h) with chiffre1b, again
        ' under the same rules.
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
                mul = Int(2 * Rnd() + 1)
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


        ' A row with no accepted neighbour shows "/" in both operand labels and in its result box,
        ' and that box is disabled so it cannot take input.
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
        ' The total box is disabled only when both extra rows are empty, which leaves just the
        ' anchor pair on the form.
        If trd1 = 0 And trh1 = 0 Then
            calculseul1.total.Text = "/"
            calculseul1.total.Enabled = False
        End If

        ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre followed
        ' by " x"; for example, nombrechiffre 5 shows "5 x". m1 and m2 are always set, because the
        ' first row always exists once the form is shown.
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

        ' Attempt 2 runs only when attempt 1 found no anchor. It repeats the search with the slot
        ' 30 to the left of the anchor and accepts a g colour of 1 or 4. It stores the anchor's
        ' number in chiffre2g and sets the shared gauche flag.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 62,
                                ' Top 205 give 62 - 70 = -8 and 205 - 200 = 5, so the piece snaps
                                ' to Left 70, Top 200.
                                If triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10 And triangle54_5.Left - (ctrl.Left - 30) <= 10 And triangle54_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_5.Top = ctrl.Top
                                        triangle54_5.Left = ctrl.Left - 30
                                        triangle54_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mirror of attempt 1's side check: a disabled piece exactly at Left - 30 on the same
            ' Top must have a d colour of 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same below-neighbour check as in attempt 1. It writes the same chiffre4h but records
            ' acceptance in trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the attempt 2 position, with the same exclusion of
            ' triangle54_5 by name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True
                                    Exit Sub 'arret de la recherche du triangle au lieu du clic
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for attempt 2. Its rows pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b, following the same operation rules as the
            ' first form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If


                ' Empty rows are blanked with "/" and their result boxes disabled, exactly as for
                ' the first form.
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

        'fin boucle pour la pose du triangle central
        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither earlier attempt found an anchor. The piece goes 53
            ' above the anchor at the same Left, and any h colour from 1 to 4 is accepted, storing
            ' the anchor's number in chiffre2h.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test adds 53 back so that a perfect fit scores 0. Example:
                                ' an anchor at Top 300, Left 120 and a drop at Top 251, Left 125
                                ' give 251 - 300 + 53 = 4 and 125 - 120 = 5, so the piece snaps to
                                ' Top 247, Left 120.
                                If triangle54_5.Top - ctrl.Top + 53 <= 10 And triangle54_5.Top - ctrl.Top + 53 >= -10 And triangle54_5.Left - ctrl.Left <= 10 And triangle54_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle54_5.Top = ctrl.Top - 53
                                        triangle54_5.Left = ctrl.Left
                                        triangle54_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A left neighbour exactly at Left - 30 must have a d colour of 3 or 4, and its number
            ' goes to chiffre3d. The rejection here restores Enabled because the piece is disabled
            ' by now.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub  'arret de la recherche du triangle au lieu du clic
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A right neighbour exactly at Left + 30 must have a g colour of 1 or 4, and its
            ' number goes to chiffre3g. This check sets the same trd3 flag as the left-neighbour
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
                                    If triangle54_5.Left + 30 = ctrl3.Left And triangle54_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated once more for the attempt 3 position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then
                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True
                                    Exit Sub 'arret de la recherche du triangle au lieu du clic
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for attempt 3. Its first row pairs chiffre2h with chiffre1b and its second row
            ' pairs chiffre3d with chiffre1g; rows governed by trd3 and trh3 are filled or blanked
            ' as in the other forms.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If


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
        'FIN TROIS LIGNES DU MILIEU
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once for each drop that found an anchor in any attempt, and the
            ' new value is written to the compteur control.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that matched no anchor lands back on triangle54_2's position. Enabled is left
        ' unchanged because this handler did not disable the piece in that case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_5.Top = triangle54_2.Top
            triangle54_5.Left = triangle54_2.Left
        End If





    End Sub


End Class
