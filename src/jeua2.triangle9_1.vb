' Handles the release of the draggable piece triangle9_1 on Panel1. It tries to snap the piece
' next to a piece already placed, checks the colour of every edge that touches another piece, and
' on success opens a calculseul form filled with the numbers that meet on those edges. Three
' placements are tried in a fixed order, each only when the ones before found no anchor: right of
' an anchor, left of it, then above it. Each placement snaps, looks for up to two more touching
' pieces, and rejects the drop if another piece already sits on the same spot. Throughout, the
' code writes couleur1 or chiffre, calls couleur_triangle or chiffrage, and then reads couleur,
' chiffreg, chiffred or chiffreh from the shared form state.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle9_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_1.MouseUpEvent
        ' The handler returns here, so the snap search below does not run after a right release. The
        ' Top and Left of triangle9_2 are also the home position that every rejected drop returns
        ' to.
        If e.button = 2 Then
            ' A right release only swaps which control is shown. triangle9_1 is hidden and
            ' triangle9_2 is shown on top of the other controls. Because the handler returns here,
            ' _mouseDown keeps its value.
            triangle9_1.Visible = False
            triangle9_2.Visible = True
            triangle9_2.BringToFront()
            Return
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag. A release with any other button except 2
            ' still runs the whole snap search below.
            _mouseDown = False
        End If

        ' trg1/trd1/trh1 hold what the first placement found, trg2/trd2/trh2 the second and
        ' trg3/trd3/trh3 the third. They are reset on every release because later blocks test them
        ' to choose a placement and to decide which rows of the form to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers on this piece's own edges. Each one is paired with the
        ' number on the touching edge of a neighbour. For example, chiffre1g (4) meets chiffre2d
        ' when the piece sits to the right of an anchor.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 5

        ' First placement. The loops build 61 × 3 = 183 names with the even suffixes 2, 4 and 6.
        ' Each name is compared against every control in Panel1, so a name counts only if such a
        ' control exists.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For a = 12 and b = 4 the name is triangle12_4.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls can anchor the piece, which is the same state
                        ' this routine gives triangle9_1 once it snaps. Their Top must also be
                        ' above socle1.Top minus triangle1_1's height, so controls at or below
                        ' that line are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur_triangle is called
                            ' with that key in couleur1, and couleur is read right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop counts when triangle9_1 is within 10 pixels, on each axis,
                            ' of the spot 30 pixels right of the anchor. With the anchor at Top
                            ' 100, Left 200 and a drop at Top 106, Left 222, the differences are 6
                            ' and 222 - 230 = -8, so the piece snaps to Top 100, Left 230.
                            If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left + 30) <= 10 And triangle9_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 2 or 4 accepts a piece on this side. Any other
                                ' value sends the piece home and returns at once, even if an
                                ' anchor later in the scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage is called with the key in chiffre, and its result
                                    ' is read from chiffred. That value is kept in chiffre2d, the
                                    ' number paired with chiffre1g on the form.
                                    chiffre2d = chiffred
                                    triangle9_1.Top = ctrl.Top
                                    triangle9_1.Left = ctrl.Left + 30

                                    ' The loop goes on after a match, so a later anchor within
                                    ' range can re-snap the piece. The last accepted anchor
                                    ' decides where it lands.
                                    triangle9_1.Enabled = False

                                    trg1 = 1
                                Else

                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first placement. This looks for a placed even-suffix piece
        ' exactly 30 pixels to the right at the same Top. Exact equality is enough here because
        ' the snap copied its coordinates from the anchor.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour's g key has been looked up before this position
                                ' test, so couleur_triangle runs for every disabled candidate, not
                                ' only the one that touches.
                                If triangle9_1.Left + 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then

                                    ' The neighbour's g key must give couleur 3 or 4. Otherwise
                                    ' the snap is undone: the piece goes home and is enabled
                                    ' again, reversing the disable done when it snapped.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour's number that meets
                                        ' chiffre1d. trd1 makes the form fill its second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        triangle9_1.Enabled = True
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour for the first placement. This is a placed even-suffix piece exactly 53
        ' pixels lower at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 100 looks for a placed piece at
                                ' Top 153 with the same Left.
                                If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then

                                    ' The lower piece's h key must give couleur 1 or 4. Its number
                                    ' chiffre4h meets chiffre1b in the form's third row.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left

                                        triangle9_1.Enabled = True
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check, run whatever the first placement found. The suffixes 1, 3 and 5 are
        ' checked, and a disabled piece at exactly the same Top and Left rejects the drop and
        ' sends this piece home enabled.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle9_1 itself has an odd suffix
                            ' and is disabled once it has snapped, so it would always match
                            ' itself.
                            If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                triangle9_1.Enabled = True
                                triangle9_1.Top = triangle9_2.Top
                                triangle9_1.Left = triangle9_2.Left
                                triangle9_1.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each accepted first placement opens a new calculseul form. The form is shown first and
        ' its fields are filled afterwards.
        If trg1 = 1 Then

            Dim calcul As calculseul

            calcul = New calculseul()
            calcul.Show()

            ' operation picks the sign for every row: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". For 2 and 4, whichever of the two numbers compares greater is written
            ' first. For 3, the order is random.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For numbers 9 and 4 this writes 9 - 4, never 4 - 9. The division branch below
                ' uses the same rule.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer before each draw. Rnd is in [0, 1), so 2
                ' * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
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
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the neighbour on the right was found. It pairs
            ' chiffre3g with chiffre1d under the same rules for each operation.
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

            ' The third row is filled only when the lower neighbour was found. It pairs chiffre4h
            ' with chiffre1b.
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

            ' A row with no neighbour shows "/" in both numbers and in its answer box, and that
            ' answer box is disabled.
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

            ' With neither extra neighbour, the total box is also set to "/" and disabled, which
            ' leaves a single-row exercise.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each row in use get nombrechiffre
            ' followed by " x". Rows not in use keep their labels.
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
        ' Second placement, tried only when the first found no anchor. The target spot is 30
        ' pixels left of an anchor, and the anchor's g key must give couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 95,
                                ' Left 175 give -5 and 175 - 170 = 5. The piece snaps to Top 100,
                                ' Left 170.
                                If triangle9_1.Top - ctrl.Top <= 10 And triangle9_1.Top - ctrl.Top >= -10 And triangle9_1.Left - (ctrl.Left - 30) <= 10 And triangle9_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number that meets chiffre1d.
                                        ' gauche is set to 1 here but is not read in this routine.
                                        chiffre2g = chiffreg
                                        triangle9_1.Top = ctrl.Top
                                        triangle9_1.Left = ctrl.Left - 30
                                        triangle9_1.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour exactly 30 pixels to the left at the same Top. Its d key must give couleur
            ' 2 or 4, and its number chiffre3d meets chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Any other colour undoes the snap in the same way as in the
                                    ' first placement: the piece goes home, is enabled again, and
                                    ' the handler returns.
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour test is the same as in the first placement: 53 pixels down, the
            ' h key, couleur 1 or 4, and the number stored into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle9_1.Top + 53 = ctrl3.Top And triangle9_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the position the second placement may have set. A
            ' match sends the piece home enabled.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the second placement mirrors the first. It uses the anchor's chiffre2g
            ' against chiffre1d, the left neighbour's chiffre3d against chiffre1g, and the lower
            ' neighbour's chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As calculseul

                calcul2 = New calculseul
                calcul2.Show()

                ' The sign and ordering rules for each operation are the same as on the first
                ' form.
                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If

                ' The second row appears only when the left neighbour was found.
                If trd2 = 1 Then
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

                ' The third row appears only when the lower neighbour was found.
                If trh2 = 1 Then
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
                ' Unused rows are blanked with "/" and disabled, as on the first form.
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
                ' The m labels follow the same chiffremultiple rule as on the first form.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then

                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither side placement found an anchor. The piece goes
        ' directly above an anchor, with its Top 53 pixels less.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: with the anchor at Top 200, Left 300, a drop at Top
                                ' 150, Left 305 gives 150 - 200 + 53 = 3 and 305 - 300 = 5. Both
                                ' are within 10, so the piece snaps to Top 147, Left 300.
                                If triangle9_1.Top - ctrl.Top + 53 <= 10 And triangle9_1.Top - ctrl.Top + 53 >= -10 And triangle9_1.Left - ctrl.Left <= 10 And triangle9_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h key must give couleur 1 or 4. Its number
                                    ' chiffre2h later pairs with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle9_1.Top = ctrl.Top - 53
                                        triangle9_1.Left = ctrl.Left
                                        triangle9_1.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle9_1.Top = triangle9_2.Top
                                        triangle9_1.Left = triangle9_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour 30 pixels to the left of the snapped spot. It is tested with the d key and
            ' couleur 2 or 4, and its number is kept in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_1.Left - 30 = ctrl2.Left And triangle9_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour 30 pixels to the right of the snapped spot. It is tested with the g key
            ' and couleur 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle9_1.Left + 30 = ctrl3.Left And triangle9_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_1.Top = triangle9_2.Top
                                            triangle9_1.Left = triangle9_2.Left
                                            triangle9_1.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is run again for the spot chosen by the third placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_1.Top = ctrl4.Top And triangle9_1.Left = ctrl4.Left And ctrl4.Name <> "triangle9_1" Then
                                    triangle9_1.Enabled = True
                                    triangle9_1.Top = triangle9_2.Top
                                    triangle9_1.Left = triangle9_2.Left
                                    triangle9_1.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the third placement puts chiffre2h against chiffre1b in the first row.
            ' When trd3 is set, it puts chiffre3d against chiffre1g in the second row.
            If trg3 = 1 Then
                Dim calcul3 As calculseul

                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    ' Each row follows the same ordering and random-order rules as the other two
                    ' forms.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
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
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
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
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and, when both are unused, the total are blanked with "/" and
                ' disabled, as on the other forms.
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
                ' The m labels follow the same chiffremultiple rule as on the other forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. Drops
        ' rejected earlier have already returned and never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor in any of the three placements, the piece goes home. It was never
        ' disabled on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle9_1.Top = triangle9_2.Top
            triangle9_1.Left = triangle9_2.Left
        End If
    End Sub
End Class
