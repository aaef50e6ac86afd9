' Handles the mouse release on the draggable piece triangle46_5. A right click swaps it for
' triangle46_6, and a release with any other button tries to snap it against a piece already fixed
' on Panel1. Three placements are tried in order: to the right of a piece, to its left, then 53
' pixels above it. Each placement scans every control named triangle<1..61>_<2|4|6>, builds a
' colour key for couleur_triangle and a number key for chiffrage, then checks further neighbours
' and overlaps. A snap that survives these checks opens a calculseul form with up to three
' operations. Form-level fields (the tr* flags, the chiffre* values, operation, compteurtriangle)
' carry state between these steps, and a rejected move puts the piece back at triangle46_2's
' position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every release ends in one of three ways: a swap, a snap followed by a calculation form, or a
    ''' return to the home spot. Positions are compared as pixel Top/Left values. Pieces that sit
    ''' side by side are 30 pixels apart horizontally, and pieces stacked vertically are 53 pixels
    ''' apart. Many exits use Exit Sub, so any code after a rejection never runs for that release,
    ''' including the counter update at the end.
    ''' </summary>
    Private Sub triangle46_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_5.MouseUpEvent
        ' Button 2 (right) hides this piece and brings triangle46_6 to the front as a visible
        ' piece. The Exit Sub skips all snapping. Position is not copied across, so triangle46_6
        ' appears wherever it already is.
        If e.button = 2 Then
            triangle46_5.Visible = False
            triangle46_6.Visible = True
            triangle46_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 only clears the drag flag. Any button other than 2 still falls through to the
        ' snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 mark which placement
        ' snapped (right of, left of, above a piece). The matching trd and trh flags mark the side
        ' and below neighbour checks for that placement. Later blocks read these flags to decide
        ' which rows of the form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's three fixed numbers. Within each placement, chiffre1g is paired
        ' with a neighbour's d value and chiffre1d with a g value. chiffre1b is paired with the h
        ' value from the piece 53 pixels below.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 2
        ' First placement: put this piece just to the right of an already fixed piece. Only
        ' suffixes 2, 4 and 6 are scanned here; triangle46_5 has an odd suffix, so it never
        ' matches itself. For each of the 183 names (61 × 3), the inner For Each walks the whole
        ' Panel1 control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Candidates are disabled controls, the state a piece gets when it is
                        ' fixed in place. Their Top must also be above socle1.Top minus one piece
                        ' height (triangle1_1.Height).
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle". For
                            ' example, triangle12_4 gives 12_4, so couleur1 becomes coul12_4d.
                            ' couleur_triangle is called with this key set, and couleur is tested
                            ' immediately after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Me.couleur_triangle()
                            ' The snap tolerance is ±10 pixels around the spot 30 pixels right of
                            ' the candidate. Example: a candidate at Left 100, Top 200 and a drop
                            ' at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5. Both are
                            ' in range, so the piece snaps to Left 130, Top 200.
                            If triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left + 30) <= 10 And triangle46_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 or 4 on the candidate's d side accept this piece.
                                ' Any other code inside the tolerance sends the piece home and
                                ' ends the handler before trg1 is set.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre holding the same key as
                                    ' couleur1. Its chiffred result is kept as chiffre2d for the
                                    ' first row of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle46_5.Top = ctrl.Top
                                    triangle46_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed, which is the same
                                    ' state the scans in this handler use to recognise placed
                                    ' pieces.
                                    triangle46_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, look for a fixed piece exactly 30 pixels further right on the
        ' same row. Exact equality is enough here because the piece now sits on snapped
        ' coordinates taken from another piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour's g side is tested. Codes 1 or 4 supply
                                ' chiffre3g for row two. Any other code undoes the snap and
                                ' re-enables the piece so it can be dragged again.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Me.couleur_triangle()
                                If triangle46_5.Left + 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Also after a right-side snap, look for a fixed piece exactly 53 pixels below at the same
        ' Left. Its h side supplies chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Me.couleur_triangle()
                                If triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                    ' Every code from 1 to 4 is accepted for the piece below. Any
                                    ' other value of couleur, such as 0, rejects the whole move.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: an odd-suffixed fixed piece (suffix 1, 3 or 5) at exactly the new Top and
        ' Left makes the move invalid. This also runs when nothing snapped, in which case it
        ' compares the raw drop position. Because the line continues with an underscore, the Exit
        ' Sub belongs to the single-line If and only fires on an overlap. In that case trg1 keeps
        ' its value, but the form and the counter are skipped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_5" Then triangle46_5.Enabled = True : triangle46_5.Top = triangle46_2.Top : triangle46_5.Left = triangle46_2.Left : _
                            triangle46_5.Enabled = True : Exit Sub
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A fresh calculseul form is shown, then filled. Row one pairs chiffre2d with
            ' chiffre1g. The value of operation picks the sign: 1 gives "+", 2 gives "-", 3 gives
            ' "x", 4 gives ":".
            Dim calcul As New calculseul()
            calcul.Show()
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first. For example, chiffre2d 2 and
                ' chiffre1g 6 are shown as 6 - 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(Rnd * 2 + 1) is 1 or 2. This gives
                ' multiplication a random operand order.
                Randomize()
                mul = Int((Rnd() * 2) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also places the larger value first. For example, 2 and 6 are shown as 6
                ' : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is only filled when the right-hand neighbour check succeeded. It pairs
            ' chiffre3g with chiffre1d, using the same sign and ordering rules as row one.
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
                    mul = Int((Rnd() * 2) + 1)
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
            ' Row three is only filled when a piece was found 53 pixels below. It pairs chiffre4h
            ' with chiffre1b under the same rules.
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
                    mul = Int((Rnd() * 2) + 1)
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
            ' When no right-hand neighbour was found, row two shows "/" and its result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' When no piece below was found, row three is blanked the same way.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With neither extra row in use, the total box is disabled too, leaving row one as the
            ' only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre & " x" in
            ' front of it. Rows two and three get this prefix only when their neighbour was found.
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

        ' Second placement, tried only if the right-side placement did not snap: put the piece
        ' just left of a fixed piece. It uses the same scan and height cutoff, but reads the
        ' candidate's g side and targets 30 pixels to the left of it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Me.couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 − 170 = −5 and 108 − 100 = 8. The piece
                                ' snaps to Left 170, Top 100.
                                If triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left - 30) <= 10 And triangle46_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 or 4 accept the piece. gauche is set to 1 in this
                                    ' handler only when this left-side placement is used.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_5.Top = ctrl.Top
                                        triangle46_5.Left = ctrl.Left - 30
                                        triangle46_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a fixed neighbour exactly 30 pixels to the left. Its d side with code 2 or
            ' 4 gives chiffre3d for row two; any other code undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Me.couleur_triangle()
                                    If triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same below-neighbour check as in the first placement, now filling
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Me.couleur_triangle()
                                    If triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check against odd-suffixed fixed pieces, now at the left-side position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_5" Then triangle46_5.Enabled = True : triangle46_5.Top = triangle46_2.Top : triangle46_5.Left = triangle46_2.Left : _
                                triangle46_5.Enabled = True : Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2g with chiffre1d. Row two pairs chiffre3d with chiffre1g, and
            ' row three pairs chiffre4h with chiffre1b. Each row follows the sign and ordering
            ' rules of the first form.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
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
                    mul = Int((Rnd() * 2) + 1)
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
                        mul = Int((Rnd() * 2) + 1)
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
                        mul = Int((Rnd() * 2) + 1)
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
                ' Unused rows are blanked as in the first placement, keyed on trd2 and trh2.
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
                ' The multiplier prefixes follow the same rule as in the first placement, keyed on
                ' trd2 and trh2.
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

        ' Third placement, tried only when neither side placement snapped: put the piece 53 pixels
        ' above a fixed piece at the same Left. The candidate's h side accepts any code from 1 to
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Me.couleur_triangle()
                                ' Top − ctrl.Top + 53 is the distance to ctrl.Top − 53. Example: a
                                ' candidate at Top 300, Left 80 and a drop at Top 250, Left 84
                                ' give 250 − 300 + 53 = 3 and 84 − 80 = 4. The piece snaps to Top
                                ' 247, Left 80.
                                If triangle46_5.Top - ctrl.Top + 53 <= 10 And triangle46_5.Top - ctrl.Top + 53 >= -10 And triangle46_5.Left - ctrl.Left <= 10 And triangle46_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle46_5.Top = ctrl.Top - 53
                                        triangle46_5.Left = ctrl.Left
                                        triangle46_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Check the neighbours on the snapped row. A piece 30 pixels to the left is checked on
            ' its d side (codes 2 or 4, value into chiffre3d).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Me.couleur_triangle()
                                    If triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece 30 pixels to the right is checked on its g side (codes 1 or 4, value into
            ' chiffre3g). A match here also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Me.couleur_triangle()
                                    If triangle46_5.Left + 30 = ctrl3.Left And triangle46_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check, now at the position above the candidate.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_5" Then triangle46_5.Enabled = True : triangle46_5.Top = triangle46_2.Top : triangle46_5.Left = triangle46_2.Left : _
                                triangle46_5.Enabled = True : Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h with chiffre1b. Rows two and three are driven by trd3 and
            ' trh3 in the same way as in the other placements.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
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
                    mul = Int((Rnd() * 2) + 1)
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
                        mul = Int((Rnd() * 2) + 1)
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
                        mul = Int((Rnd() * 2) + 1)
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
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                ' trh3 is only assigned when it is cleared at the top of the handler. So at this
                ' point it is 0, and row three is blanked with "/".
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
        ' Any snap that reaches this point has passed the neighbour and overlap checks, and it
        ' counts once. compteur displays the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped within tolerance, so the piece goes back to triangle46_2's position. Its
        ' Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_5.Top = triangle46_2.Top
            triangle46_5.Left = triangle46_2.Left
        End If
    End Sub
End Class
