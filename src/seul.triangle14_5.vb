' Handles the release of the draggable triangle14_5 piece on Panel1: it snaps the piece against an
' already placed triangle and checks its touching sides, then opens a calculseul exercise form
' built from the numbers on those sides. The right button instead swaps the piece for
' triangle14_6. For a placement, three phases are tried in a fixed order: an anchor to the left,
' then one to the right, then one below, and each later phase runs only when the earlier ones
' found nothing. Every phase follows the same pattern: snap to the anchor, test the other
' neighbours by exact position, reject an occupied slot, then fill the form. The code always sets
' couleur1 or chiffre before calling couleur_triangle or chiffrage, and it reads couleur,
' chiffred, chiffreg or chiffreh only after those calls.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    Private Sub triangle14_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_5.MouseUpEvent
        ' Exit Sub follows the right-button test, so the snapping checks below do not run for the
        ' right button.
        If e.button = 2 Then
            ' The right button hides this piece and shows triangle14_6 in its place, and
            ' BringToFront makes it draw above the other Panel1 controls. Exit Sub leaves
            ' triangle14_5 where it is, with its flags and Enabled state unchanged.
            triangle14_5.Visible = False
            triangle14_6.Visible = True
            triangle14_6.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears _mouseDown. Any other button except 2 still runs the placement
        ' logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are not local to this handler, so they would keep the previous release's
        ' results if they were not cleared here. trg1, trg2 and trg3 record which anchoring phase
        ' snapped. The trd and trh flags record which extra neighbours were found in that phase.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three side numbers. chiffre1g is paired with a piece 30 to
        ' the left, chiffre1d with a piece 30 to the right, and chiffre1b with a piece 53 below.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 6

        ' Phase one looks for a placed anchor that will sit 30 to the left of this piece. Only
        ' even suffixes 2, 4 and 6 are scanned, with names from triangle1_2 to triangle61_6. Each
        ' of the 183 names walks every control in Panel1, so one pass costs 183 times the number
        ' of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a piece as already placed. The Top limit
                        ' excludes pieces near socle1: if socle1.Top were 500 and
                        ' triangle1_1.Height 50, only placed pieces with Top below 450 would act
                        ' as anchors. The neighbour scans later in this handler do not apply this
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", and
                            ' the length of 12 simply takes the rest. For example, "triangle14_2"
                            ' gives "14_2", so couleur1 becomes "coul14_2d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 already set, and couleur is
                            ' read only after this call. Reordering these two steps would test the
                            ' colour of the previously scanned piece.
                            couleur_triangle()
                            ' The drop is accepted within plus or minus 10 on both axes around the
                            ' point (ctrl.Left + 30, ctrl.Top). For example, an anchor at Left
                            ' 200, Top 100 and a drop at Left 235, Top 95 give differences of 5
                            ' and -5, so the piece snaps to Left 230, Top 100.
                            If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left + 30) <= 10 And triangle14_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 are accepted on the anchor's "d" side
                                ' here. Code 4 is accepted on every side in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the name in chiffre, and chiffred is read
                                    ' right after the call, so the anchor's number is captured
                                    ' before the next scanned piece overwrites it.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses exact coordinates, so the neighbour scans
                                    ' below can compare positions with equality. Disabling the
                                    ' piece marks it as placed, which is the same test these scans
                                    ' use for other pieces.
                                    triangle14_5.Top = ctrl.Top
                                    triangle14_5.Left = ctrl.Left + 30
                                    triangle14_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle14_2's
                                    ' position and stops. No form is shown and the counter does
                                    ' not change.
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' This runs only after a snap, and it looks for a placed piece whose Left is exactly 30 to
        ' the right of this one on the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' After snapping to Left 230, Top 100, a placed piece at Left 260,
                                ' Top 100 matches here. Its "g" colour must then be 2 or 4.
                                If triangle14_5.Left + 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting the right neighbour undoes the snap: the piece
                                        ' goes back to triangle14_2's position and is enabled
                                        ' again so it can be dragged later.
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        triangle14_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This looks for a placed piece directly below, at the same Left and exactly 53 lower. Its
        ' "h" colour must be 1 or 4, and its number becomes chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with this piece at Top 100, a placed piece at Top
                                ' 153 and the same Left counts as the neighbour below.
                                If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        triangle14_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' This is the occupancy check. A placed piece with an odd suffix (1, 3 or 5) at exactly
        ' this position means the slot is already taken. The name test is needed because
        ' triangle14_5 itself has an odd suffix, is disabled after snapping and always shares its
        ' own position. Since this check runs after the neighbour checks, it cancels even a fully
        ' matched drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                triangle14_5.Enabled = True
                                triangle14_5.Top = triangle14_2.Top
                                triangle14_5.Left = triangle14_2.Left
                                triangle14_5.Enabled = True
                                Exit Sub
                            End If


                        End If

                    End If

                Next
            Next

        Next

        ' Every release that snaps in phase one creates and shows a new calculseul instance, then
        ' enables Timer2 and sets valide to "1".
        If trg1 = 1 Then

            Dim calcul1 As New calculseul

            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' The first row pairs the anchor's number chiffre2d with this piece's chiffre1g. The
            ' value of operation picks the row: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":".
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first. For example, chiffre2d =
                ' 4 and chiffre1g = 6 display as 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Each operand order for the multiplication is
                ' therefore equally likely.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction and shows ":" as
                ' its sign.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's chiffre3g with this piece's chiffre1d,
            ' following the same operator rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing neighbour fills that row's operands and result with "/" and disables its
            ' result box, so nothing can be typed there.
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

            ' The total is disabled only when both extra rows are missing. With one extra row
            ' present, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels get a prefix. For example,
            ' nombrechiffre = 3 labels each operand as "3 x". Rows 2 and 3 are labelled only if
            ' their neighbour was found.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Phase two runs only if phase one found no anchor. It is the mirror case, where the
        ' placed anchor will sit 30 to the right of this piece.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point here is (ctrl.Left - 30, ctrl.Top). For
                                ' example, an anchor at Left 200 gives a target of 170, so a drop
                                ' at Left 178 (a difference of 8) snaps to 170.
                                If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left - 30) <= 10 And triangle14_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This tests the anchor's "g" side, which faces this piece's
                                    ' right side. Its number becomes chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_5.Top = ctrl.Top
                                        triangle14_5.Left = ctrl.Left - 30
                                        triangle14_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path in this handler,
                                        ' and this handler never resets it.
                                        gauche = 1

                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' This looks for a placed piece exactly 30 to the left on the same Top. Its "d" colour
            ' must be 3 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with this piece snapped at Left 170, a placed
                                    ' piece at Left 140 on the same Top is the left neighbour.
                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' This check for the piece below is identical to phase one's. It also writes
            ' chiffre4h, which is safe to share because only one phase fills a form per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If
            ' This is the same occupancy check as in phase one. It must run after the snap,
            ' because before the snap the position has not been made exact.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next

            Next
            ' Phase two's form pairs chiffre2g with chiffre1d in row one. Row two pairs chiffre3d
            ' with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul

                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in phase one, subtraction puts the value that compares greater first. For
                    ' example, chiffre2g = 2 and chiffre1d = 9 give 9 - 2.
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
                    ' Int(2 * Rnd() + 1) gives 1 or 2, which picks the operand order for the
                    ' multiplication row.
                    mul = Int(2 * Rnd() + 1)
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

                ' The second row uses the left neighbour's chiffre3d against this piece's
                ' chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row uses chiffre4h from the lower neighbour against chiffre1b.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' A row without a neighbour is filled with "/" and its result box is disabled,
                ' just as in phase one.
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

                ' The total is disabled only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The prefix labels for phase two depend on trd2 and trh2, so only the rows shown
                ' in this form are labelled.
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
        ' Phase three runs only when neither side produced an anchor. Here the anchor is a placed
        ' piece directly below this one.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression Top - ctrl.Top + 53 is within plus or minus 10
                                ' when Top is close to ctrl.Top - 53. For example, an anchor at
                                ' Top 300 gives a target of 247, so a drop at 250 (250 - 300 + 53
                                ' = 3) snaps to 247 at the anchor's Left.
                                If triangle14_5.Top - ctrl.Top + 53 <= 10 And triangle14_5.Top - ctrl.Top + 53 >= -10 And triangle14_5.Left - ctrl.Left <= 10 And triangle14_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" colour must be 1 or 4, and its number
                                    ' becomes chiffre2h, which faces this piece's chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle14_5.Top = ctrl.Top - 53
                                        triangle14_5.Left = ctrl.Left
                                        triangle14_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' This looks for a placed piece exactly 30 to the left, as in phase two. Its "d"
            ' colour must be 3 or 4, and its number becomes chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_5.Left + 30 = ctrl3.Left And triangle14_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If
            ' This is the occupancy check again. Even a matched anchor is undone if another
            ' odd-suffixed placed piece already sits at this exact position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next

            Next
            ' Phase three's first row pairs the lower anchor's chiffre2h with this piece's
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul

                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2h = 8 and chiffre1b = 6 give 8 - 6 under subtraction.
                    ' With operation 4 they give 8 : 6.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without neighbours become "/" with their result boxes disabled.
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

                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Labels m3 to m6 follow trd3 and trh3, so they match the rows filled above.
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

        ' The counter goes up once for each release that snapped in any phase. Every rejection
        ' leaves through Exit Sub earlier, so rejected drops never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was found in any phase, the piece returns to triangle14_2's position. It
        ' was never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_5.Top = triangle14_2.Top
            triangle14_5.Left = triangle14_2.Left
        End If

    End Sub
End Class
