' Handles the mouse release on the triangle piece triangle49_1 in Panel1. It tries to snap the
' piece next to a piece that is already placed, then checks the colour code of each touching side.
' When a placement succeeds it opens a calculseul window holding up to three arithmetic pairs
' built from side numbers. Placed pieces are recognised by Enabled = False and are found by
' building names of the form triangleN_M and matching them against Panel1.Controls. The handler
' talks to couleur_triangle and chiffrage only through shared fields: it writes a name into
' couleur1 or chiffre, calls the routine, then reads couleur, chiffred, chiffreg or chiffreh. The
' three placement cases are tried in a fixed order (right of a piece, left of a piece, above a
' piece), and a later case runs only when the earlier ones found no anchor.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

#Region "triangle49_1Click"
    ''' <summary>
    ''' Only the first case that finds an anchor piece is used. Every rejection after that point
    ''' puts triangle49_1 back at triangle49_2's position and leaves the handler early, so no
    ''' calculation window opens and the counter does not change.
    ''' </summary>
    Private Sub triangle49_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_1.MouseUpEvent
        ' There is one form variable per placement case. Case 2 runs only when trg1 is 0, and case
        ' 3 only when trg1 and trg2 are both 0, so at most one calculseul window is created per
        ' release.
        Dim calcul As calculseul
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        ' A right-click shows triangle49_2 in this piece's place, and the rest of the handler does
        ' not run for triangle49_1.
        If e.button = 2 Then
            triangle49_1.Visible = False
            triangle49_2.Visible = True
            ' BringToFront keeps the swapped-in piece drawn above any controls that overlap it in
            ' the panel.
            triangle49_2.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 also falls
        ' through to the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' The placement flags are reset on every release so results from an earlier drop cannot
        ' leak into this one. trgN means case N found an anchor, trdN means a side neighbour was
        ' matched, and trhN means a neighbour below was matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's left side (g), right side (d) and bottom
        ' (b). Each one is later paired with the number read from the touching side of a
        ' neighbour.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1b = 8


        ' Case 1 places the piece just to the right of a placed piece. Names triangle1_2 to
        ' triangle61_6 with an even suffix (2, 4, 6) are generated, and every name triggers a full
        ' pass over Panel1.Controls to find the control carrying it.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. Only pieces whose Top is above
                        ' socle1.Top minus triangle1_1's height can act as an anchor here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 keeps the
                            ' numeric suffix. For example "triangle12_4" gives "12_4", and
                            ' couleur1 becomes "coul12_4d", which names the neighbour's right
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and leaves its result in couleur.
                            ' The set of accepted couleur values depends on which side is
                            ' touching.
                            couleur_triangle()

                            ' The drop point must lie within 10 pixels, both ways, of the spot 30
                            ' pixels right of the neighbour at the same Top. Example: neighbour
                            ' Left 100 and piece Left 137 give 137 - 130 = 7, so the drop is
                            ' accepted if the Top difference is also within ±10.
                            If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left + 30) <= 10 And triangle49_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 is accepted on a neighbour's right side.
                                ' Any other value sends the piece back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the name in chiffre and returns the number
                                    ' for a right side in chiffred. That number becomes the
                                    ' neighbour value for row 1, paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact slot because the later
                                    ' searches compare coordinates with strict equality (Left ±
                                    ' 30, Top + 53).
                                    triangle49_1.Top = ctrl.Top
                                    triangle49_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way this
                                    ' handler recognises other placed pieces.
                                    triangle49_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the piece back to triangle49_2's
                                    ' position, and the handler ends without opening a form.
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the piece snapped, a second placed piece sitting exactly 30 pixels to its right is
        ' searched for. Its left side (g) touches this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is required here, not the ±10 tolerance, since
                                ' both positions are now aligned to slots.
                                If triangle49_1.Left + 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                    ' A neighbour's left side accepts only couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in row 2 of the
                                        ' calculation window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' must re-enable it as well as move it back.
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' This searches for a placed piece exactly 53 pixels lower at the same Left. Its top side
        ' (h) touches this piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                    ' A neighbour's top side accepts only couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' This occupancy check looks at odd-suffixed pieces (_1, _3, _5). If a placed one already
        ' sits at exactly this position, the drop is undone. triangle49_1 is excluded by name
        ' because it is itself odd-suffixed and may have just been disabled. The check runs even
        ' when trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                triangle49_1.Enabled = True

                                triangle49_1.Top = triangle49_2.Top
                                triangle49_1.Left = triangle49_2.Left
                                triangle49_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' The calculation window is filled only after all neighbour searches and the occupancy
        ' check have passed.
        If trg1 = 1 Then
            ' A fresh calculseul form is shown non-modally. The handler keeps running afterwards
            ' and fills its labels after Show.
            calcul = New calculseul
            calcul.Show()
            ' Timer2 and valide are set in the same way in all three placement cases whenever a
            ' calculation window opens.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Row 1 always pairs
            ' the anchor's number with this piece's own touching side.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d 5 and chiffre1g
                ' 2 give 5 - 2, while 2 and 5 go through Else and also give 5 - 2. Equal values
                ' take the Else branch with the same result.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. This picks the operand order for multiplication at random, and Randomize
                ' reseeds the generator first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division, like subtraction, puts the larger number first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 (chiffre3/chiffre4/signe2) is filled only when a right-hand neighbour was
            ' matched.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Row 3 (chiffre5/chiffre6/signe3) is filled only when a neighbour below was matched.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Rows without a neighbour show "/" and have their result box disabled, so only the
            ' matched rows can be answered.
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

            ' When only row 1 exists, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each used row's operands get the prefix nombrechiffre & "
            ' x". For example, nombrechiffre 3 shows "3 x". Labels m3 to m6 are set only for the
            ' rows that were filled.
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


        ' Case 2 runs only when case 1 found no anchor. It places the piece just to the left of a
        ' placed piece, so the neighbour's left side (g) touches this piece's right side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the neighbour. Example:
                                ' neighbour Left 100 gives a target of 70, so a drop at Left 64
                                ' passes (64 - 70 = -6) if Top is within ±10.
                                If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left - 30) <= 10 And triangle49_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's left side accepts only couleur 3 or 4, the
                                    ' same rule as the left-side search in case 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d, this piece's right
                                        ' side, in row 1 of calcul1.
                                        chiffre2g = chiffreg
                                        triangle49_1.Top = ctrl.Top
                                        triangle49_1.Left = ctrl.Left - 30
                                        triangle49_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, and nothing in this
                                        ' handler reads it back.
                                        gauche = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Next, a placed piece exactly 30 pixels to the left is searched for. Its right side
            ' (d) touches this piece's left side and accepts any couleur from 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2 of
                                            ' calcul1.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' The search for a neighbour below is the same as in case 1. It writes the shared
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If


            ' This is the same occupancy check as in case 1, run on the position case 2 may have
            ' snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True

                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row 1 pairs the anchor's left-side number with this piece's right side. Row 2 pairs
            ' the left neighbour's right-side number with this piece's left side.
            If trg2 = 1 Then
                calcul1 = New calculseul
                calcul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first for subtraction, as in case 1.
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The random operand order for multiplication works the same way as in case 1.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"

                End If
                ' Row 2 of calcul1 is filled only when a left-hand neighbour was matched (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If

                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If


                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"

                    End If

                End If

                ' Row 3 of calcul1 uses the same bottom pairing, chiffre4h against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If

                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If


                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' The same "/" filling and disabling rules apply to the rows of calcul1 that have
                ' no neighbour.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False

                End If


                ' The nombrechiffre prefixes are applied only to the rows of calcul1 that were
                ' filled.
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"


                    End If

                End If
            End If
        End If

        ' Case 3 runs only when neither side placement found an anchor. It places the piece
        ' directly above a placed piece, whose top side (h) touches this piece's bottom.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The condition means Top is within ±10 of ctrl.Top - 53. Example:
                                ' neighbour Top 200 gives a target of 147, and a drop at Top 150
                                ' gives 150 - 200 + 53 = 3, so it is accepted if Left is also
                                ' within ±10.
                                If triangle49_1.Top - ctrl.Top + 53 <= 10 And triangle49_1.Top - ctrl.Top + 53 >= -10 And triangle49_1.Left - ctrl.Left <= 10 And triangle49_1.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's top side accepts only couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1 of calcul2.
                                        chiffre2h = chiffreh
                                        triangle49_1.Top = ctrl.Top - 53
                                        triangle49_1.Left = ctrl.Left

                                        triangle49_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After snapping, a placed piece exactly 30 pixels to the left is searched for, using
            ' its right side (d) and accepting couleur 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' A placed piece exactly 30 pixels to the right is also searched for, using its left
            ' side (g) and accepting couleur 3 or 4. It sets the same trd3 flag as the left-side
            ' search.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle49_1.Left + 30 = ctrl3.Left And triangle49_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' This is the same occupancy check, applied to the spot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True

                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row 1 of calcul2 pairs the anchor's top-side number with this piece's bottom number.
            If trg3 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first for subtraction, as in the other cases.
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"

                End If
                ' Row 2 of calcul2 is filled whenever trd3 is set, using chiffre3d against
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are shown as "/" and disabled, as for the other two
                ' forms.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False

                End If

                ' The nombrechiffre prefixes are applied only to the rows of calcul2 that were
                ' filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"


                    End If

                End If
            End If
        End If
        ' A successful placement in any case adds one to compteurtriangle and shows the new value
        ' in compteur. A rejected drop never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If
        ' When no case found an anchor, the piece goes back to triangle49_2's position. It was
        ' never disabled, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_1.Top = triangle49_2.Top
            triangle49_1.Left = triangle49_2.Left


        End If

    End Sub

#End Region 'Fin code Region

End Class
