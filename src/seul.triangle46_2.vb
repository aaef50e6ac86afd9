' Decides where the piece triangle46_2 lands when the mouse is released over it and, when it lands
' against a piece already placed, opens a calculseul window listing the operations to work out.
' Three placements are tried in a fixed order: just right of a placed piece, just left of one,
' then just beneath one, and each later placement runs only when no earlier one snapped. Each
' placement scans Panel1 by generated control names, reads a code from couleur_triangle and a
' value from chiffrage, looks for further neighbours and overlaps, then fills the form. Any
' rejection puts the piece back at triangle46_1's position and leaves early. State arrives and
' leaves through members not declared here, such as the tr flags, operation, chiffremultiple and
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing is returned. The result is the piece's Top, Left and Enabled, the tr and chiffre
    ''' fields, a new calculseul window, Timer2, valide and compteur. Every rejection leaves through
    ''' Exit Sub, so nothing after the failing check runs: a rejected drop opens no form and leaves
    ''' the counter unchanged.
    ''' </summary>
    Private Sub triangle46_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_2.MouseUpEvent


        ' Button 2 swaps in the triangle46_3 variant. None of the placement logic below runs for
        ' this button.
        If e.button = 2 Then
            triangle46_2.Visible = False
            triangle46_3.Visible = True
            ' BringToFront draws triangle46_3 above any sibling controls that overlap it, so the
            ' swapped-in piece is not hidden.
            triangle46_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still runs all
        ' the placement logic below without clearing it.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The tr flags are not declared in this method, so they keep their values from the
        ' previous drop. Zeroing all nine here keeps an earlier placement from counting for this
        ' one. trg1, trg2 and trg3 mark which placement snapped, and the d and h flags mark extra
        ' neighbours found after it.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' Fixed operands for this piece, one per side. Each is paired with the value read from the
        ' neighbour touching that side: chiffre1g with a value read through a d code, chiffre1d
        ' with one read through a g code, and chiffre1h with one read through a b code. All three
        ' placements keep this pairing.
        chiffre1g = 3

        chiffre1d = 6

        chiffre1h = 2

        ' First placement: scan the names triangle1_1 to triangle61_5, with the second number
        ' stepping 1, 3, 5, for a placed piece that the drop sits just to the right of.
        a = 1

        Do

            b = 1

            Do

                ' The name is built from both counters; for example a = 12 and b = 3 gives
                ' "triangle12_3".
                triangle = "triangle" & a & "_" & b

                ' Every control in Panel1 is compared against each generated name, so each name
                ' costs a full pass over the panel. A name with no matching control changes
                ' nothing.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed pieces. A drop counts only if its
                        ' Top is above socle1's top minus the height of triangle1_1. A lower drop
                        ' passes every scan without snapping and ends back at triangle46_1's
                        ' position.
                        If Not ctrl.Enabled And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, with 12 only an upper bound on length. For example,
                            ' triangle12_3 gives couleur1 = "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so the check below depends
                            ' on whatever couleur_triangle leaves there for the name in couleur1.
                            Call couleur_triangle()

                            ' Matches when the drop is within 10 pixels, in both directions, of
                            ' the spot 30 to the right of ctrl. Example: ctrl at Top 100, Left 100
                            ' and a drop at Top 105, Left 132 gives 5 and 2, both in range, so the
                            ' piece snaps to Top 100, Left 130.
                            If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left + 30) <= 10 And triangle46_2.Left - (ctrl.Left + 30) >= -10 Then


                                ' On this side only codes 1 and 4 accept the piece. Any other code
                                ' rejects the drop even though the position matched.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' The result is taken from chiffred right after this call, for
                                    ' the d-side name just placed in chiffre.
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' The scan keeps going after a snap, so later candidates are
                                    ' compared against the snapped position, not the original drop
                                    ' point.
                                    triangle46_2.Top = ctrl.Top

                                    triangle46_2.Left = ctrl.Left + 30

                                    ' Disabling the piece puts it among the controls the scans
                                    ' here treat as placed. This is why the rejection paths
                                    ' further down set Enabled back to True.
                                    triangle46_2.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Rejected: the piece goes back to triangle46_1's position and
                                    ' the handler ends with no form and no change to the counter.
                                    triangle46_2.Top = triangle46_1.Top

                                    triangle46_2.Left = triangle46_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

                ' b takes 1, 3 and 5; the Loop Until test stops once it passes 5.
                b = b + 2

            Loop Until b > 5

            a = a + 1

        Loop Until a > 61

        ' The piece now sits at an exact spot. Look for a placed piece directly to its right whose
        ' g side meets it.
        If trg1 = 1 Then

            c = 1

            Do

                d = 1

                Do

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                ' The g code is read because that neighbour meets this piece with
                                ' its left side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Exact equality is enough here because the snap set Top and Left
                                ' from a real control's coordinates.
                                If triangle46_2.Left + 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then


                                    ' Codes 2 and 4 accept on the g side. A piece sitting there
                                    ' with any other code rejects the whole drop, even though the
                                    ' first match succeeded.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Besides moving back, Enabled is restored because the
                                        ' snap disabled the piece. Without this it would stay
                                        ' among the placed controls while sitting on triangle46_1.
                                        triangle46_2.Top = triangle46_1.Top

                                        triangle46_2.Left = triangle46_1.Left

                                        triangle46_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                    d = d + 2

                Loop Until d > 5

                c = c + 1

            Loop Until c > 61

        End If

        ' Look for a placed piece exactly 53 above the snapped position; its b code is the side
        ' that meets this piece.
        If trg1 = 1 Then

            f = 1

            Do

                g = 1

                Do

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then

                                    ' Any of codes 1 to 4 accepts. A piece found there with a code
                                    ' outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle46_2.Top = triangle46_1.Top

                                        triangle46_2.Left = triangle46_1.Left

                                        triangle46_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                    g = g + 2

                Loop Until g > 5

                f = f + 1

            Loop Until f > 61

        End If

        ' Overlap check, run whether or not the first placement snapped. It scans the
        ' even-suffixed names triangle1_2 to triangle61_6, with the second number 2, 4, 6. A
        ' placed one at exactly the same Top and Left sends the piece back.
        h = 1

        Do

            i = 2

            Do

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then

                            ' triangle46_2 fits this name pattern itself and is disabled after a
                            ' snap. Without the name test it would always collide with itself.
                            If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then

                                triangle46_2.Enabled = True

                                triangle46_2.Top = triangle46_1.Top

                                triangle46_2.Left = triangle46_1.Left

                                ' Enabled is set before and after the move, so the piece leaves
                                ' this path enabled either way.
                                triangle46_2.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

                i = i + 2

            Loop Until i > 6

            h = h + 1

        Loop Until h > 61

        ' Only a successful first placement builds a form, and every such drop creates a new
        ' calculseul window.
        If trg1 = 1 Then

            Dim calcul1 As New calculseul

            calcul1.Show()

            ' Timer2 is started and valide set to "1" each time a form opens, before its rows are
            ' filled.
            Timer2.Enabled = True

            valide.Text = "1"

            ' Row 1 pairs the value read from the snapped-to piece with chiffre1g. operation picks
            ' the sign and the order of the two operands.
            If operation = 1 Then

                calcul1.chiffre1.Text = chiffre2d

                calcul1.chiffre2.Text = chiffre1g

                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first. For example, chiffre2d 2 against
                ' chiffre1g 3 shows 3 - 2. Equal values take the Else branch, which gives the same
                ' result.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2 and the operands swap, so a product's
                ' order is random.
                Randomize()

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

                ' Division puts the larger value first in the same way as subtraction.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d

                    calcul1.chiffre2.Text = chiffre1g

                Else

                    calcul1.chiffre1.Text = chiffre1g

                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a right-hand neighbour was found, applying the same four
            ' rules to chiffre3g and chiffre1d.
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

                    ' Randomize reseeds before each draw, so each row picks its own order.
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

            ' Row 3 pairs the value from the piece above with chiffre1h under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4b

                    calcul1.chiffre6.Text = chiffre1h

                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calcul1.chiffre5.Text = chiffre4b

                        calcul1.chiffre6.Text = chiffre1h

                    Else

                        calcul1.chiffre5.Text = chiffre1h

                        calcul1.chiffre6.Text = chiffre4b

                    End If

                    calcul1.signe3.Text = ":"

                End If

            End If

            ' A row without its neighbour shows "/" in every box, and its result box is disabled
            ' so nothing can be entered there.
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

            ' The total is only left open when at least one extra row holds an operation.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"

                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row gets the prefix nombrechiffre followed by
            ' " x". Rows 2 and 3 get it only when their neighbour exists.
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

        ' Second placement, tried only when the first did not snap. It repeats the scan, this time
        ' for a placed piece that the drop sits just to the left of.
        If trg1 = 0 Then

            a = 1

            Do

                b = 1

                Do

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's g code is read because this piece meets it from
                                ' the left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' The target spot is 30 to the left of ctrl, within 10 pixels each
                                ' way. Example: ctrl at Left 200, Top 100 and a drop at Left 165,
                                ' Top 96 gives 165 - 170 = -5 and -4, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left - 30) <= 10 And triangle46_2.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Codes 2 and 4 accept on the g side, as in the neighbour
                                    ' check of the first placement.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        triangle46_2.Top = ctrl.Top

                                        triangle46_2.Left = ctrl.Left - 30

                                        triangle46_2.Enabled = False

                                        trg2 = 1

                                        ' gauche is set to 1 only on this placement; the other
                                        ' placements leave it unchanged.
                                        gauche = 1

                                    Else

                                        ' Rejected at the first match: back to triangle46_1 with
                                        ' no form and no count.
                                        triangle46_2.Top = triangle46_1.Top

                                        triangle46_2.Left = triangle46_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                    b = b + 2

                Loop Until b > 5

                a = a + 1

            Loop Until a > 61

            ' Look for a placed piece directly to the left of the snapped position whose d side
            ' meets it. Codes 1 and 4 accept and supply chiffre3d.
            If trg2 = 1 Then

                c = 1

                Do

                    d = 1

                    Do

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' Exact equality works because the piece now sits at
                                    ' coordinates copied from a control.
                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle46_2.Top = triangle46_1.Top

                                            triangle46_2.Left = triangle46_1.Left

                                            triangle46_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                        d = d + 2

                    Loop Until d > 5

                    c = c + 1

                Loop Until c > 61

            End If

            ' Piece above: the same 53 offset and the same acceptance of codes 1 to 4 as in the
            ' first placement, stored in chiffre4b.
            If trg2 = 1 Then

                f = 1

                Do

                    g = 1

                    Do

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle46_2.Top = triangle46_1.Top

                                            triangle46_2.Left = triangle46_1.Left

                                            triangle46_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                        g = g + 2

                    Loop Until g > 5

                    f = f + 1

                Loop Until f > 61

            End If

            ' The same overlap check as before. It runs again here against the position this
            ' placement left.
            h = 1

            Do

                i = 2

                Do

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then

                                    triangle46_2.Enabled = True

                                    triangle46_2.Top = triangle46_1.Top

                                    triangle46_2.Left = triangle46_1.Left

                                    triangle46_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                    i = i + 2

                Loop Until i > 6

                h = h + 1

            Loop Until h > 61

            ' Form for the second placement: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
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

                    ' The larger value goes first, so the result cannot be negative, as in the
                    ' first placement.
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

                ' Row 2 is filled only when trd2 shows a left-hand neighbour was found.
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

                ' Row 3 is filled only when trh2 shows a piece above.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4b

                        calcul2.chiffre6.Text = chiffre1h

                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calcul2.chiffre5.Text = chiffre4b

                            calcul2.chiffre6.Text = chiffre1h

                        Else

                            calcul2.chiffre5.Text = chiffre1h

                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = ":"

                    End If

                End If

                ' Unused rows and the total are closed the same way as for the first placement.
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

        ' Third placement, tried only when neither side placement snapped. It looks for a placed
        ' piece that the drop sits just beneath, 53 lower.
        If trg1 = 0 And trg2 = 0 Then

            a = 1

            Do

                b = 1

                Do

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's b code is read because this piece meets it from
                                ' below.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                ' Example: ctrl at Top 200, Left 60 and a drop at Top 258, Left 55
                                ' gives 258 - 200 - 53 = 5 and 55 - 60 = -5, both within 10, so
                                ' the piece snaps to Top 253, Left 60.
                                If triangle46_2.Top - ctrl.Top - 53 <= 10 And triangle46_2.Top - ctrl.Top - 53 >= -10 And triangle46_2.Left - ctrl.Left <= 10 And triangle46_2.Left - ctrl.Left >= -10 Then

                                    ' Any of codes 1 to 4 accepts, so only a code outside that
                                    ' range rejects this match.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb

                                        triangle46_2.Top = ctrl.Top + 53

                                        triangle46_2.Left = ctrl.Left

                                        triangle46_2.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle46_2.Top = triangle46_1.Top

                                        triangle46_2.Left = triangle46_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                    b = b + 2

                Loop Until b > 5

                a = a + 1

            Loop Until a > 61

            ' After the snap, a piece directly to the left with d code 1 or 4 supplies chiffre3d
            ' and sets trd3.
            If trg3 = 1 Then

                c = 1

                Do

                    d = 1

                    Do

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle46_2.Top = triangle46_1.Top

                                            triangle46_2.Left = triangle46_1.Left

                                            triangle46_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                        d = d + 2

                    Loop Until d > 5

                    c = c + 1

                Loop Until c > 61

            End If

            ' A piece directly to the right with g code 2 or 4 supplies chiffre4g and sets trh3.
            ' This placement does not look for a piece above.
            If trg3 = 1 Then

                f = 1

                Do

                    g = 1

                    Do

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle46_2.Left + 30 = ctrl3.Left And triangle46_2.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle46_2.Top = triangle46_1.Top

                                            triangle46_2.Left = triangle46_1.Left

                                            triangle46_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                        g = g + 2

                    Loop Until g > 5

                    f = f + 1

                Loop Until f > 61

            End If

            ' The same overlap check on even-suffixed names, against the position after this
            ' placement.
            h = 1

            Do

                i = 2

                Do

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then

                                    triangle46_2.Enabled = True

                                    triangle46_2.Top = triangle46_1.Top

                                    triangle46_2.Left = triangle46_1.Left

                                    triangle46_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                    i = i + 2

                Loop Until i > 6

                h = h + 1

            Loop Until h > 61

            ' Form for the third placement: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul

                calcul3.Show()

                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2b

                    calcul3.chiffre2.Text = chiffre1h

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b

                        calcul3.chiffre2.Text = chiffre1h

                    Else

                        calcul3.chiffre1.Text = chiffre1h

                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = ":"

                End If

                ' Row 2 uses the left-hand neighbour found through trd3.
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

                ' Row 3 uses the right-hand neighbour, chiffre4g, against chiffre1d, since that
                ' neighbour meets this piece's d side.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4g

                        calcul3.chiffre6.Text = chiffre1d

                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            calcul3.chiffre5.Text = chiffre4g

                            calcul3.chiffre6.Text = chiffre1d

                        Else

                            calcul3.chiffre5.Text = chiffre1d

                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = ":"

                    End If

                End If

                ' Rows without a neighbour, and the total when both are missing, are closed as in
                ' the other forms.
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

                ' The nombrechiffre prefixes follow the same rule as before: rows 2 and 3 only
                ' when filled.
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

        ' Nothing snapped in any placement, for example after a drop at or below the socle1 line,
        ' so the piece goes back to triangle46_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle46_2.Top = triangle46_1.Top

            triangle46_2.Left = triangle46_1.Left

        End If

        ' A drop that reaches here with a snap adds one to compteurtriangle and shows it in
        ' compteur. Rejected drops already left through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
