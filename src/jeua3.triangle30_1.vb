' Handles the release of a draggable triangle piece on a board panel. The right button swaps it
' for a companion piece; any other release tries to snap it beside or above an already placed
' piece, then checks its other neighbours. Placement is tried in a fixed order: anchor on the
' piece's left, then on its right, then below it, with each later phase running only while the
' earlier anchor flags are still zero. Each touching side must pass a colour test through
' couleur_triangle and gives a number through chiffrage, kept in shared fields. A successful
' placement opens a calculseul form with up to three operations built from those numbers and the
' shared operation mode, and increments the placed-piece counter; a failed one moves the piece
' back to triangle30_2's position.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs after triangle30_1 has been dragged and let go. The handler can return early in several
    ''' places: the right-button swap, a colour mismatch on the anchor or a neighbour, and an exact
    ''' overlap with a placed odd-numbered piece. None of the early returns except the swap changes
    ''' the counter or opens a calculation form.
    ''' </summary>
    Private Sub triangle30_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_1.MouseUpEvent
        ' Right button swaps to triangle30_2 and brings it to the front. The placement checks below
        ' do not run for triangle30_1. triangle30_2's position is also where every rejected drop
        ' sends triangle30_1 back.
        If e.button = 2 Then
            triangle30_1.Visible = False
            triangle30_2.Visible = True
            triangle30_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any other button that is not the right one
        ' still runs the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, so values from an earlier drop cannot make
        ' a phase run or fill a form row. The tr?1 flags belong to the phase with the anchor on
        ' the left, tr?2 to the phase with the anchor on the right and tr?3 to the phase with the
        ' anchor below. The g flag of each set marks the anchor; the d and h flags mark extra
        ' neighbours that fill the form's second and third rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers of this piece itself. When the form rows are filled,
        ' chiffre1g is paired with a neighbour's d value, chiffre1d with a g value and chiffre1b
        ' with an h value.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 4

        ' Phase one looks for an anchor on the piece's left. Every name triangle<a>_<b>, with a
        ' from 1 to 61 and b even, is matched against Panel1's direct children, so odd-numbered
        ' pieces are never anchors. Each name is compared with the whole collection, and a name
        ' with no control simply finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (disabled) whose Top lies strictly above
                        ' socle1.Top minus one piece height count as anchors. The neighbour scans
                        ' further down do not apply this height test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so for
                            ' triangle5_2 couleur1 becomes coul5_2d; the trailing letter picks
                            ' which side of that piece is looked up. couleur_triangle is called
                            ' before the position test, so couleur is refreshed for every placed
                            ' candidate, even one that is out of reach.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' This is the snap window: the drop must be within 10 px of the
                            ' anchor's Top and within 10 px of the anchor's Left plus 30. Example:
                            ' an anchor at Left 100, Top 200 and a drop at Left 135, Top 195 give
                            ' offsets 5 and -5, so the piece snaps to Left 130, Top 200. A drop at
                            ' Left 141 gives 11 and is ignored for this anchor.
                            If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left + 30) <= 10 And triangle30_1.Left - (ctrl.Left + 30) >= -10 Then

                                'triangle sur un triangle 30 bleu
                                If couleur = 2 Or couleur = 4 Then
                                    ' The anchor's d side must report colour 2 or 4. Colour 4
                                    ' passes every side test in this handler, while 2 passes only
                                    ' on d sides, 3 only on g sides and 1 only on h sides.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage works from the name in chiffre, and the result is
                                    ' read from chiffred here, from chiffreg for g sides and from
                                    ' chiffreh for h sides. Each result is copied at once into its
                                    ' row field, because the later checks read those same outputs
                                    ' again after their own calls.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly 30 px right of the anchor,
                                    ' at the anchor's Top. The neighbour checks rely on these
                                    ' exact coordinates because they compare with = and no
                                    ' tolerance. Disabling marks the piece as placed, the same
                                    ' state other pieces are tested for. The loop goes on after a
                                    ' match, so later candidates are compared against the snapped
                                    ' position.
                                    triangle30_1.Top = ctrl.Top
                                    triangle30_1.Left = ctrl.Left + 30
                                    triangle30_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour on the anchor sends the piece back to
                                    ' triangle30_2's position and ends the handler. No other
                                    ' anchor or phase is tried, and the counter stays as it was.
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour check, done only after an anchor was taken. A placed even-numbered
        ' piece whose Left is exactly 30 px greater and whose Top matches must show colour 3 or 4
        ' on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Exact equality works here because the snap above has already
                                ' aligned the piece to the anchor. Example: a piece snapped to
                                ' Left 130 matches a neighbour at Left 160 only.
                                If triangle30_1.Left + 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                    'triangle sur un triangle 30 vert
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' This value goes into the form's second row, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A neighbour with the wrong colour cancels the whole
                                        ' drop, even though the anchor fitted. The piece was
                                        ' disabled at the snap, so it is re-enabled here; without
                                        ' that it would stay marked as placed back at
                                        ' triangle30_2's position.
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Below-neighbour check: a placed even-numbered piece exactly 53 px lower at the same Left
        ' must show colour 1 or 4 on its h side. Example: a piece snapped to Top 200, Left 130
        ' matches a neighbour at Top 253, Left 130 and nothing else.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                    'triangle sur un triangle 30 vert
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' This value goes into the form's third row, and trh1
                                        ' switches that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-numbered pieces (suffixes 1, 3 and 5). It runs whatever phase
        ' one found: if a placed one sits at exactly this Top and Left, the spot is taken and the
        ' drop is undone. The name test stops triangle30_1, which is odd-numbered and may now be
        ' disabled at this very position, from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then 'on ne fait pas disparaitre le triangle
                                ' Enabled is set both before and after the move, so the piece ends
                                ' up draggable whichever phase disabled it.
                                triangle30_1.Enabled = True
                                triangle30_1.Top = triangle30_2.Top
                                triangle30_1.Left = triangle30_2.Left
                                triangle30_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for every successful anchor; this handler
        ' neither closes nor reuses an earlier one. Its first row pairs the anchor's d value with
        ' chiffre1g.
        If trg1 = 1 Then
            Dim calculs As New calculseul
            calculs.Show()
            ' operation picks the sign. Value 1 keeps the anchor's value first; 2 and 4 put the
            ' larger value first, so the subtraction never goes negative; 3 orders the pair at
            ' random. Example: operation 2 with chiffre2d 3 and chiffre1g 9 shows 9 - 3, and equal
            ' values take the Else branch, with chiffre1g first. Any other value leaves the row's
            ' texts as they were.
            If operation = 1 Then
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with about even odds. Randomize reseeds before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If

            ' Row two pairs the right-hand neighbour's g value with chiffre1d and follows the same
            ' ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's h value with chiffre1b and follows the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre5.Text = chiffre4h
                    calculs.chiffre6.Text = chiffre1b
                    calculs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculs.chiffre5.Text = chiffre4h
                        calculs.chiffre6.Text = chiffre1b
                    Else
                        calculs.chiffre5.Text = chiffre1b
                        calculs.chiffre6.Text = chiffre4h
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result box, and that
            ' result box is disabled. The total box is disabled only when neither extra row was
            ' filled.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand gets a prefix made from nombrechiffre and "
            ' x". m1 and m2 always get it; m3 to m6 get it only for rows that were filled and are
            ' otherwise left unchanged.
            If chiffremultiple = 1 Then
                calculs.m1.Text = nombrechiffre & " x"
                calculs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " x"
                    calculs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " x"
                    calculs.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Phase two runs only if no anchor was found on the left. It looks for a placed
        ' even-numbered piece about 30 px to the right, under the same height limit. Example: an
        ' anchor at Left 100 gives a target Left of 70, so drops from Left 60 to 80 that are also
        ' within 10 px vertically snap to it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is read this time, because the piece sits on
                                ' that side of it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left - 30) <= 10 And triangle30_1.Left - (ctrl.Left - 30) >= -10 Then

                                    'triangle sur un triangle 30 vert
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        ' The piece snaps to exactly 30 px left of the anchor.
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of this handler, so it keeps its value into
                                        ' later drops.
                                        triangle30_1.Top = ctrl.Top
                                        triangle30_1.Left = ctrl.Left - 30
                                        triangle30_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in phase one, a wrong anchor colour sends the piece
                                        ' back and ends the handler without trying phase three.
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed even-numbered piece exactly 30 px to the left is
            ' checked on its d side for colour 2 or 4. Its value becomes row two, paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        'triangle sur un triangle 30 bleu
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour follows the same 53 px rule and h side as in phase one and
            ' shares the chiffre4h field. Only one of the two phases can reach this kind of check
            ' in a single drop, since phase two runs only when trg1 is 0.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                        'triangle sur un triangle 30 vert
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' If phase two snapped the piece, this checks the new spot. Otherwise the position is
            ' the same as in the earlier overlap check, which already passed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then 'on ne fait pas disparaitre le triangle
                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second form: row one pairs the right-hand anchor's g value (chiffre2g) with
            ' chiffre1d. Row two pairs the left neighbour's d value with chiffre1g, and row three
            ' pairs the lower neighbour with chiffre1b. Signs and ordering follow the same
            ' operation rules as the first form.
            If trg2 = 1 Then
                Dim calculs2 As New calculseul
                calculs2.Show()
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = ":"
                End If

                ' Row two is filled only when a left-hand neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4h
                        calculs2.chiffre6.Text = chiffre1b
                        calculs2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = ":"
                    End If
                End If

                ' The empty-row marking and the m prefixes below work the same way as for the
                ' first form, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculs2.chiffre3.Text = "/"
                    calculs2.chiffre4.Text = "/"
                    calculs2.resultat2.Text = "/"
                    calculs2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs2.chiffre5.Text = "/"
                    calculs2.chiffre6.Text = "/"
                    calculs2.resultat3.Text = "/"
                    calculs2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs2.total.Text = "/"
                    calculs2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculs2.m1.Text = nombrechiffre & " x"
                    calculs2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = nombrechiffre & " x"
                        calculs2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = nombrechiffre & " x"
                        calculs2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Phase three runs only when neither side anchor was found, and the drop must lie about 53
        ' px above a placed even-numbered piece. Example: an anchor at Top 300 and a drop at Top
        ' 250 give 250 - 300 + 53 = 3, which passes, and the piece snaps to Top 247 at the
        ' anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor below is read on its h side, where colour 1 or 4
                                ' passes.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle30_1.Top - ctrl.Top + 53 <= 10 And triangle30_1.Top - ctrl.Top + 53 >= -10 And triangle30_1.Left - ctrl.Left <= 10 And triangle30_1.Left - ctrl.Left >= -10 Then
                                    'triangle sur un triangle 30 vert

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle30_1.Top = ctrl.Top - 53
                                        triangle30_1.Left = ctrl.Left
                                        triangle30_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour for this upward placement: a piece exactly 30 px to the left is
            ' checked on its d side for colour 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        'triangle sur un triangle 30 bleu
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: a piece exactly 30 px to the right is checked on its g side for
            ' colour 3 or 4. It raises the same trd3 flag as the left-neighbour check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle30_1.Left + 30 = ctrl3.Left And triangle30_1.Top = ctrl3.Top Then
                                        'triangle sur un triangle 30 vert
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left
                                            triangle30_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check runs on the position phase three left, whether or not it snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then 'on ne fait pas disparaitre le triangle
                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Third form: row one pairs the lower anchor's h value (chiffre2h) with chiffre1b. Row
            ' two pairs chiffre3d with chiffre1g when trd3 is set, and row three is filled only if
            ' trh3 is 1.
            If trg3 = 1 Then
                Dim calculs3 As New calculseul
                calculs3.Show()
                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2h
                    calculs3.chiffre2.Text = chiffre1b
                    calculs3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g
                        calculs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4h
                        calculs3.chiffre6.Text = chiffre1b
                        calculs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total box are marked the same way as in the other two forms,
                ' here keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculs3.chiffre3.Text = "/"
                    calculs3.chiffre4.Text = "/"
                    calculs3.resultat2.Text = "/"
                    calculs3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs3.chiffre5.Text = "/"
                    calculs3.chiffre6.Text = "/"
                    calculs3.resultat3.Text = "/"
                    calculs3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs3.total.Text = "/"
                    calculs3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculs3.m1.Text = nombrechiffre & " x"
                    calculs3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = nombrechiffre & " x"
                        calculs3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = nombrechiffre & " x"
                        calculs3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful anchor counts one more placed piece and shows the new count. Drops undone
        ' above have already returned and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor in any phase, the piece snapped nowhere and goes back to triangle30_2's
        ' position. No phase disabled it, so it stays draggable without touching Enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_1.Top = triangle30_2.Top
            triangle30_1.Left = triangle30_2.Left
        End If
    End Sub

End Class
