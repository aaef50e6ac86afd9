' Handles the release of the draggable piece triangle59_1 on form seul: it tries to snap the piece
' beside an already placed piece, checks the colours of the edges that touch, and opens a
' calculseul form with sums built from the values of those edges. Three placements are tried in
' order: to the right of a neighbour, to its left, then above it. Each later one runs only if the
' earlier ones did not snap, and each then probes the other sides for more neighbours at exact
' offsets. Form fields carry the state between steps: couleur1 goes into couleur_triangle and
' couleur comes back, chiffre goes into chiffrage and chiffred, chiffreg or chiffreh comes back,
' and the tr* flags record which edges matched. A colour mismatch or an overlap with a placed
' piece sends the piece back to triangle59_2's position and ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early Exit Sub below leaves compteurtriangle unchanged and opens no calculseul form,
    ''' so a rejected drop neither counts nor produces an exercise.
    ''' </summary>
    Private Sub triangle59_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_1.MouseUpEvent
        ' The right button hides this piece and brings triangle59_2 to the front. The placement
        ' checks below do not run.
        If e.button = 2 Then
            triangle59_1.Visible = False
            triangle59_2.Visible = True
            triangle59_2.BringToFront()
            Exit Sub
        End If

        ' The left button ends the drag. The drop is evaluated for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are form fields, so they are cleared on each drop. trg1 and trg2 decide
        ' below whether the second and third placement branches run at all, so values left over
        ' from an earlier drop would change which branch is tried.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values for its g, d and b sides. Each is paired below
        ' with the value read from the facing edge of a neighbour, for example chiffre1g with a
        ' left neighbour's d edge.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        'triangle ¨range 1x1 1x3 1x9
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters, so Mid from position 9 returns the rest
                            ' of the name. For "triangle12_4" this gives "12_4", making couleur1
                            ' "coul12_4d". couleur_triangle then turns that key into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted when the piece lies within 10 px of the slot
                            ' just right of the anchor, which is 30 px right at the same top. For
                            ' example, with an anchor at Left 100 and Top 200, a drop at Left 135
                            ' and Top 195 gives 135 - 130 = 5 and 195 - 200 = -5, so it snaps.
                            If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left + 30) <= 10 And triangle59_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts any of the four colour codes. Any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage was just given the anchor's d key, so chiffred now
                                    ' holds that edge's value. It is kept as chiffre2d for the
                                    ' first row of the exercise.
                                    chiffre2d = chiffred
                                    ' The piece snaps to exactly 30 px right of the anchor, which
                                    ' is what the exact-equality probes below rely on.
                                    triangle59_1.Top = ctrl.Top
                                    triangle59_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, matching the Enabled
                                    ' = False test these loops use to find neighbours.
                                    triangle59_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled yet on this path, so only
                                    ' its position is restored, onto triangle59_2's location.
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The piece is snapped now, so this checks for a placed piece exactly 30 px to its right.
        ' Such a piece's g edge faces this piece's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_1.Left + 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                    ' A g edge only matches colour codes 3 or 4. Otherwise the
                                    ' whole placement is undone.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Probes for a placed piece exactly 53 px lower at the same left, whose h edge faces this
        ' piece's b edge. Only colour codes 2 or 4 match there.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        triangle59_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed pieces (_1, _3, _5). If one that is placed sits at
        ' exactly this position, the drop is refused. It runs even when no snap happened, because
        ' an unsnapped drop can still land exactly on a piece.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle59_1 is itself one of the names scanned (a = 59, i = 1) and
                            ' always matches its own position, so it is excluded by name.
                            If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                triangle59_1.Enabled = True
                                triangle59_1.Top = triangle59_2.Top
                                triangle59_1.Left = triangle59_2.Left
                                triangle59_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side placement, a new calculseul form is opened. Row 1 pairs the anchor's
        ' d value with this piece's g value, row 2 pairs the right neighbour's g value with this
        ' piece's d value, and row 3 pairs the lower neighbour's h value with this piece's b
        ' value.
        If trg1 = 1 Then
            Dim calc As calculseul
            calc = New calculseul
            calc.Show()
            ' Timer2 and the "1" in valide are set for each successful placement. Their use lies
            ' outside this handler.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves the row's numbers and sign unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction and division, the greater value is put first so the
                    ' operation runs from larger to smaller. For example, values 7 and 1 give "7 -
                    ' 1" whichever edge each came from.
                    If chiffre2d > chiffre1g Then
                        calc.chiffre1.Text = chiffre2d
                        calc.chiffre2.Text = chiffre1g
                    Else
                        calc.chiffre1.Text = chiffre1g
                        calc.chiffre2.Text = chiffre2d
                    End If
                    calc.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. This makes the operand order of a product random.
                        ' Randomize reseeds the generator first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre1.Text = chiffre2d
                            calc.chiffre2.Text = chiffre1g
                        Else
                            calc.chiffre1.Text = chiffre1g
                            calc.chiffre2.Text = chiffre2d
                        End If
                        calc.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calc.chiffre1.Text = chiffre2d
                                calc.chiffre2.Text = chiffre1g
                            Else
                                calc.chiffre1.Text = chiffre1g
                                calc.chiffre2.Text = chiffre2d
                            End If
                            calc.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only if a right neighbour matched. Otherwise it is blanked further
            ' down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calc.chiffre3.Text = chiffre3g
                            calc.chiffre4.Text = chiffre1d
                        Else
                            calc.chiffre3.Text = chiffre1d
                            calc.chiffre4.Text = chiffre3g
                        End If
                        calc.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc.chiffre3.Text = chiffre3g
                                calc.chiffre4.Text = chiffre1d
                            Else
                                calc.chiffre3.Text = chiffre1d
                                calc.chiffre4.Text = chiffre3g
                            End If
                            calc.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calc.chiffre3.Text = chiffre3g
                                    calc.chiffre4.Text = chiffre1d
                                Else
                                    calc.chiffre3.Text = chiffre1d
                                    calc.chiffre4.Text = chiffre3g
                                End If
                                calc.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 is filled only if a lower neighbour matched, using the same four operation
            ' cases.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc.chiffre5.Text = chiffre4h
                                calc.chiffre6.Text = chiffre1b
                            Else
                                calc.chiffre5.Text = chiffre1b
                                calc.chiffre6.Text = chiffre4h
                            End If
                            calc.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calc.chiffre5.Text = chiffre4h
                                    calc.chiffre6.Text = chiffre1b
                                Else
                                    calc.chiffre5.Text = chiffre1b
                                    calc.chiffre6.Text = chiffre4h
                                End If
                                calc.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row with no matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled so it cannot be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With only the anchor row present, the total is blanked as well. At least one extra
            ' row keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's m labels show nombrechiffre followed by
            ' " x". Rows blanked above keep their labels untouched.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement: nothing snapped on the right, so this tries to put the piece 30 px to
        ' the left of an anchor. The piece's d edge then faces the anchor's g edge, and only
        ' colour codes 3 or 4 are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 px window as the first branch, but centred on ctrl.Left
                                ' - 30. For example, an anchor at Left 100 accepts a drop at Left
                                ' 60 to 80 with a top within 10 px of the anchor's.
                                If triangle59_1.Top - ctrl.Top <= 10 And triangle59_1.Top - ctrl.Top >= -10 And triangle59_1.Left - (ctrl.Left - 30) <= 10 And triangle59_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_1.Top = ctrl.Top
                                        triangle59_1.Left = ctrl.Left - 30
                                        triangle59_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-side snap. It is not
                                        ' cleared at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The piece now sits left of the anchor, so a placed piece exactly 30 px further left
            ' faces this piece's g edge with its d edge. Any of the four colour codes matches.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The anchor lies at Left + 30, so this probe only looks at
                                    ' the opposite side, Left - 30.
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour probe as the first branch: a piece 53 px lower at the same
            ' left, h edge with colour 2 or 4. Its value also goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle59_1.Top + 53 = ctrl3.Top And triangle59_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap refusal as before, applied to the left-side snap position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for a left-side placement. Row 1 pairs the anchor's g value with this
            ' piece's d value, row 2 pairs the left neighbour's d value with this piece's g value,
            ' and row 3 pairs the lower neighbour's h value with this piece's b value.
            If trg2 = 1 Then
                Dim calc2 As calculseul
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The operation cases mirror the first exercise: ordering by size for 2 and 4, a
                ' random order for 3.
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calc2.chiffre1.Text = chiffre2g
                            calc2.chiffre2.Text = chiffre1d
                        Else
                            calc2.chiffre1.Text = chiffre1d
                            calc2.chiffre2.Text = chiffre2g
                        End If
                        calc2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc2.chiffre1.Text = chiffre2g
                                calc2.chiffre2.Text = chiffre1d
                            Else
                                calc2.chiffre1.Text = chiffre1d
                                calc2.chiffre2.Text = chiffre2g
                            End If
                            calc2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calc2.chiffre1.Text = chiffre2g
                                    calc2.chiffre2.Text = chiffre1d
                                Else
                                    calc2.chiffre1.Text = chiffre1d
                                    calc2.chiffre2.Text = chiffre2g
                                End If
                                calc2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 appears only if the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc2.chiffre3.Text = chiffre3d
                                calc2.chiffre4.Text = chiffre1g
                            Else
                                calc2.chiffre3.Text = chiffre1g
                                calc2.chiffre4.Text = chiffre3d
                            End If
                            calc2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc2.chiffre3.Text = chiffre3d
                                    calc2.chiffre4.Text = chiffre1g
                                Else
                                    calc2.chiffre3.Text = chiffre1g
                                    calc2.chiffre4.Text = chiffre3d
                                End If
                                calc2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc2.chiffre3.Text = chiffre3d
                                        calc2.chiffre4.Text = chiffre1g
                                    Else
                                        calc2.chiffre3.Text = chiffre1g
                                        calc2.chiffre4.Text = chiffre3d
                                    End If
                                    calc2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 appears only if a lower neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calc2.chiffre5.Text = chiffre4h
                                calc2.chiffre6.Text = chiffre1b
                            Else
                                calc2.chiffre5.Text = chiffre1b
                                calc2.chiffre6.Text = chiffre4h
                            End If
                            calc2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc2.chiffre5.Text = chiffre4h
                                    calc2.chiffre6.Text = chiffre1b
                                Else
                                    calc2.chiffre5.Text = chiffre1b
                                    calc2.chiffre6.Text = chiffre4h
                                End If
                                calc2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calc2.chiffre5.Text = chiffre4h
                                        calc2.chiffre6.Text = chiffre1b
                                    Else
                                        calc2.chiffre5.Text = chiffre1b
                                        calc2.chiffre6.Text = chiffre4h
                                    End If
                                    calc2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing rows and the total are blanked and disabled exactly as in the first
                ' exercise.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' The m labels follow the same rule: rows 1 and 2 always, the others only when
                ' their row is active.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side placement snapped: it puts the piece 53 px
        ' above an anchor. The anchor's h edge then meets this piece's b edge, and only colour
        ' codes 2 or 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the offset from the slot 53 px above the
                                ' anchor. For example, with an anchor at Top 300, a drop at Top
                                ' 250 gives 250 - 300 + 53 = 3, inside the 10 px window, and the
                                ' piece snaps to Top 247.
                                If triangle59_1.Top - ctrl.Top + 53 <= 10 And triangle59_1.Top - ctrl.Top + 53 >= -10 And triangle59_1.Left - ctrl.Left <= 10 And triangle59_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly one row above the anchor,
                                        ' sharing its left edge.
                                        triangle59_1.Top = ctrl.Top - 53
                                        triangle59_1.Left = ctrl.Left
                                        triangle59_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_1.Top = triangle59_2.Top
                                        triangle59_1.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the raised position, a placed piece exactly 30 px to the left offers its d edge
            ' to this piece's g edge. Any of the four colour codes matches.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_1.Left - 30 = ctrl2.Left And triangle59_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 px to the right offers its g edge, with colour codes 3 or
            ' 4. Its value goes into chiffre3g, and a match also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_1.Left + 30 = ctrl3.Left And triangle59_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_1.Top = triangle59_2.Top
                                            triangle59_1.Left = triangle59_2.Left
                                            triangle59_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap refusal, applied to the raised snap position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_1.Top = ctrl4.Top And triangle59_1.Left = ctrl4.Left And ctrl4.Name <> "triangle59_1" Then
                                    triangle59_1.Enabled = True
                                    triangle59_1.Top = triangle59_2.Top
                                    triangle59_1.Left = triangle59_2.Left
                                    triangle59_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for a placement above an anchor. Row 1 pairs the anchor's h value with this
            ' piece's b value, and row 2 pairs chiffre3d with this piece's g value.
            If trg3 = 1 Then
                Dim calc3 As calculseul
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The operation cases are the same as in the other two exercises.
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calc3.chiffre1.Text = chiffre2h
                            calc3.chiffre2.Text = chiffre1b
                        Else
                            calc3.chiffre1.Text = chiffre1b
                            calc3.chiffre2.Text = chiffre2h
                        End If
                        calc3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc3.chiffre1.Text = chiffre2h
                                calc3.chiffre2.Text = chiffre1b
                            Else
                                calc3.chiffre1.Text = chiffre1b
                                calc3.chiffre2.Text = chiffre2h
                            End If
                            calc3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calc3.chiffre1.Text = chiffre2h
                                    calc3.chiffre2.Text = chiffre1b
                                Else
                                    calc3.chiffre1.Text = chiffre1b
                                    calc3.chiffre2.Text = chiffre2h
                                End If
                                calc3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 is shown when trd3 is 1, which the left or right probe of this branch may
                ' have set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc3.chiffre3.Text = chiffre3d
                                calc3.chiffre4.Text = chiffre1g
                            Else
                                calc3.chiffre3.Text = chiffre1g
                                calc3.chiffre4.Text = chiffre3d
                            End If
                            calc3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc3.chiffre3.Text = chiffre3d
                                    calc3.chiffre4.Text = chiffre1g
                                Else
                                    calc3.chiffre3.Text = chiffre1g
                                    calc3.chiffre4.Text = chiffre3d
                                End If
                                calc3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc3.chiffre3.Text = chiffre3d
                                        calc3.chiffre4.Text = chiffre1g
                                    Else
                                        calc3.chiffre3.Text = chiffre1g
                                        calc3.chiffre4.Text = chiffre3d
                                    End If
                                    calc3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is shown only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calc3.chiffre5.Text = chiffre4h
                                calc3.chiffre6.Text = chiffre1b
                            Else
                                calc3.chiffre5.Text = chiffre1b
                                calc3.chiffre6.Text = chiffre4h
                            End If
                            calc3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc3.chiffre5.Text = chiffre4h
                                    calc3.chiffre6.Text = chiffre1b
                                Else
                                    calc3.chiffre5.Text = chiffre1b
                                    calc3.chiffre6.Text = chiffre4h
                                End If
                                calc3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calc3.chiffre5.Text = chiffre4h
                                        calc3.chiffre6.Text = chiffre1b
                                    Else
                                        calc3.chiffre5.Text = chiffre1b
                                        calc3.chiffre6.Text = chiffre4h
                                    End If
                                    calc3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Absent rows and the total are blanked and disabled as in the other exercises.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' The m labels are filled for rows 1 and 2, and for rows 2 and 3 only when their
                ' flag is set.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Each accepted placement, in whichever branch, adds one to compteurtriangle and shows the
        ' new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no branch snapped, the piece returns to triangle59_2's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_1.Top = triangle59_2.Top
            triangle59_1.Left = triangle59_2.Left
        End If

    End Sub
End Class
