' Handles a mouse release on the piece triangle55_3 in Panel1. Apart from the button-2 swap, it
' snaps the drop onto a placed (disabled) piece found 30 px to its left, else 30 px to its right,
' else 53 px below. It then looks for further placed pieces at exact offsets. Each candidate is
' checked through couleur_triangle and its number read through chiffrage, both driven by shared
' variables set just before the call. A rejected or unmatched drop goes back to triangle55_2's
' position. An accepted one opens a calculseul window pairing this piece's numbers 5, 1 and 8 with
' its neighbours' numbers, and raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every button other than 2 goes through the same placement search, and only button 1 also
    ''' clears _mouseDown. Each rejection below moves the piece to triangle55_2's position and
    ''' exits, so no calculation window opens and the counter is left unchanged.
    ''' </summary>
    Private Sub triangle55_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_3.MouseUpEvent
        ' Button 2 hides this piece and shows triangle55_4 instead. The placement logic below does
        ' not run for triangle55_3 after a right release.
        If e.button = 2 Then
            Me.triangle55_3.Visible = False
            Me.triangle55_4.Visible = True
            Me.triangle55_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then

            Me._mouseDown = False
        End If

        ' These flags are not declared here, so they keep their values between releases and must
        ' be cleared first. trg1, trg2 and trg3 record which of the three anchor cases snapped the
        ' piece, and the trd and trh flags record whether the second and third neighbour was
        ' found. The windows fill rows only for flags set on this release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers. By position, chiffre1g (5) is always paired with a placed
        ' piece 30 px to its left, chiffre1d (1) with one 30 px to its right, and chiffre1b (8)
        ' with one 53 px below.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8

        ' Case 1 looks for an anchor 30 px to the left of the drop. Only names with an even second
        ' number (2, 4, 6) are tried, for first numbers 1 to 61, so triangle55_3 can never be its
        ' own anchor. For each name the whole Panel1.Controls collection is scanned, as in every
        ' search below.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 this builds "triangle12_4".
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Placed pieces are recognised by Enabled = False. The anchor must also
                        ' have its Top above socle1.Top minus one triangle1_1 height; the
                        ' neighbour searches further on do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The length 12 is more than any
                            ' suffix here needs, the longest being "61_6".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set immediately before this call and couleur is tested
                            ' immediately after, and every search keeps that order. The call runs
                            ' for every disabled candidate, including ones far from the drop.
                            couleur_triangle()
                            ' Snap tolerance is 10 px on each axis around (ctrl.Left + 30,
                            ' ctrl.Top). An anchor at Left 200, Top 100 and a drop at Left 236,
                            ' Top 95 give differences 6 and -5, so the piece moves to Left 230,
                            ' Top 100. A drop at Left 242 (difference 12) does not match.
                            If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left + 30) <= 10 And triangle55_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only candidates already within the tolerance can reject the
                                ' drop. couleur 2 or 4 is accepted; any other value sends the
                                ' piece back and ends the handler at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set just before chiffrage, and chiffred is copied
                                    ' right after it. This gives the anchor's number for the first
                                    ' exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle55_3.Top = ctrl.Top
                                    triangle55_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same way the
                                    ' searches recognise other placed pieces. Every later
                                    ' rejection in this case sets Enabled back to True.
                                    triangle55_3.Enabled = False
                                    trg1 = 1
                                Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second neighbour is a placed piece exactly 30 px to the right at the same Top.
        ' Equality without tolerance works because the piece was just snapped to the anchor's
        ' exact Top and to a Left 30 px from it.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this side couleur_triangle and chiffrage are fed a key
                                ' ending in "g" instead of "d".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle55_3.Left + 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                    ' Values 1 to 4 are accepted here, and anything else undoes
                                    ' the snap by re-enabling the piece and sending it back. If no
                                    ' piece stands there, trd1 stays 0 and row 2 is shown as "/".
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The third neighbour is a placed piece exactly 53 px lower (Top + 53) at the same Left.
        ' It is read with an "h" key and accepted only for couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd-suffixed names (1, 3, 5): if a placed piece already occupies
        ' exactly this position, the drop is refused. triangle55_3 is excluded by name because it
        ' is in this list and may itself be disabled by now. The check also runs when no anchor
        ' matched, comparing the raw drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                triangle55_3.Enabled = True
                                triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created and shown for each accepted drop, and its fields are
        ' filled after Show.
        If trg1 = 1 Then

            Dim calcul1 As New calculseul
            calcul1.Show()

            ' operation selects the exercise type shared by all three rows. 1 is addition in fixed
            ' order, 2 is subtraction and 4 is division with the operand that compares greater
            ' first, and 3 is multiplication with the order drawn at random.
            If operation = 1 Then

                ' Row 1 pairs the anchor's number chiffre2d with this piece's 5.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' With chiffre2d = 3 against chiffre1g = 5 the test fails, so the row reads 5 - 3.
                ' Ties also take the Else branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' This uses the same ordering as subtraction, so the first operand is the one that
                ' compares greater. For 8 and 2 the row reads 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a right-hand neighbour was accepted, pairing chiffre3g
            ' with this piece's 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only when a piece below was accepted, pairing chiffre4h with this
            ' piece's 8.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else : calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else : calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else : calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = ":"

                End If
            End If

            ' A row whose neighbour is missing shows "/" in both operands and in its result box.
            ' That result box is disabled so it takes no input.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' When only row 1 exists, the total box is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand present gets a prefix label such as "3 x"
            ' for nombrechiffre = 3. m1 and m2 always get one; the row 2 and row 3 labels are set
            ' only for rows that were filled.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = nombrechiffre.ToString + " " + "x"
                calcul1.m2.Text = nombrechiffre.ToString + " " + "x"


                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre.ToString + " " + "x"
                    calcul1.m4.Text = nombrechiffre.ToString + " " + "x"
                End If

                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre.ToString + " " + "x"
                    calcul1.m6.Text = nombrechiffre.ToString + " " + "x"
                End If


            End If

        End If

        ' Case 2 is tried only when case 1 found no anchor. The drop is matched against a placed
        ' piece 30 px to its right, read with a "g" key and accepted for couleur 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This mirrors the case 1 tolerance with the target point at
                                ' ctrl.Left - 30. An anchor at Left 200, Top 100 and a drop at
                                ' Left 165, Top 104 give differences -5 and 4, so the piece snaps
                                ' to Left 170, Top 100.
                                If triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10 And triangle55_3.Left - (ctrl.Left - 30) <= 10 And triangle55_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_3.Top = ctrl.Top
                                        triangle55_3.Left = ctrl.Left - 30
                                        triangle55_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case.
                                        gauche = 1
                                    Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour for case 2 is on the left, exactly 30 px away at the same Top.
            ' It is checked with a "d" key and couleur 2 or 4, the rule case 1 applied to a
            ' left-hand anchor.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece below must be exactly 53 px lower at the same Left. It follows the same
            ' "h" rule as case 1 and also stores into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupied-position refusal as in case 1, now applied to the case 2
            ' snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul2 swaps the pairings of case 1. The anchor's chiffre2g goes with this piece's
            ' 1 and the left neighbour's chiffre3d with its 5, while row 3 is built as in case 1.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"

                    End If
                End If

                ' Missing rows of calcul2 are blanked and disabled by the same rule as the first
                ' window.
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

                    calcul2.m1.Text = nombrechiffre.ToString + " " + "x"
                    calcul2.m2.Text = nombrechiffre.ToString + " " + "x"


                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre.ToString + " " + "x"
                        calcul2.m4.Text = nombrechiffre.ToString + " " + "x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre.ToString + " " + "x"
                        calcul2.m6.Text = nombrechiffre.ToString + " " + "x"
                    End If


                End If
            End If
        End If
        ' Case 3 is tried only when neither side anchor matched. The drop is matched against a
        ' placed piece 53 px below it, with an "h" key and couleur 3 or 4 accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The drop must be within 10 px of (ctrl.Left, ctrl.Top - 53). An
                                ' anchor at Left 120, Top 300 and a drop at Left 125, Top 250 give
                                ' 250 - 300 + 53 = 3 and 5, so the piece snaps to Left 120, Top
                                ' 247.
                                If triangle55_3.Top - ctrl.Top + 53 <= 10 And triangle55_3.Top - ctrl.Top + 53 >= -10 And triangle55_3.Left - ctrl.Left <= 10 And triangle55_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is set 53 px above the anchor, the inverse of the
                                        ' Top + 53 test used for pieces below.
                                        triangle55_3.Top = ctrl.Top - 53
                                        triangle55_3.Left = ctrl.Left
                                        triangle55_3.Enabled = False
                                        trg3 = 1
                                    Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour for case 3 sits 30 px away at the new Top and is checked
            ' with the "d" rule. Its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The right-hand neighbour for case 3 sits 30 px away at the same Top and is checked
            ' with a "g" key, accepting couleur 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle55_3.Left + 30 = ctrl3.Left And triangle55_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupied-position refusal, applied to the case 3 snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And ctrl4.Name <> "triangle55_3" Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top : triangle55_3.Left = triangle55_2.Left : triangle55_3.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul3 puts the piece below first, with chiffre2h paired with this piece's 8 in row
            ' 1. The left neighbour's chiffre3d is paired with its 5 in row 2.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"

                    End If
                End If

                ' Blank rows of calcul3 follow the same "/" and disable rule as the other two
                ' windows.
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

                    calcul3.m1.Text = nombrechiffre.ToString + " " + "x"
                    calcul3.m2.Text = nombrechiffre.ToString + " " + "x"


                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre.ToString + " " + "x"
                        calcul3.m4.Text = nombrechiffre.ToString + " " + "x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre.ToString + " " + "x"
                        calcul3.m6.Text = nombrechiffre.ToString + " " + "x"
                    End If


                End If
            End If

        End If

        ' The counter grows by one per accepted drop, because every rejection path exits before
        ' this point. The new value is written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched in any of the three cases, so the piece returns to triangle55_2's
        ' position. Enabled is left alone, since none of the cases disabled it on this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_3.Top = triangle55_2.Top
            triangle55_3.Left = triangle55_2.Left
        End If

    End Sub

End Class
