' Handles the release of the draggable piece triangle24_3 on the board held in Panel1. A
' right-button release swaps it for triangle24_4. Any other release tries to snap it beside an
' already placed piece: first on that piece's right, then on its left, then above it. Each attempt
' scans the controls named triangle<n>_<2|4|6>, reads an edge colour through couleur_triangle and
' an edge number through chiffrage, both driven by the shared couleur1 and chiffre strings, and
' records matches in the trg/trd/trh flags. A colour mismatch or a collision sends the piece back
' onto triangle24_2's position; a successful snap opens a new calculseul form filled with up to
' three operations and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts run in a fixed priority: right of an anchor (trg1), else left
    ''' of one (trg2), else above one (trg3). Each later block tests the earlier flags, so once one
    ''' attempt snaps the others are skipped.
    ''' </summary>
    Private Sub triangle24_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_3.MouseUpEvent

        ' triangle24_4 is shown where it already is; this handler does not move it. The checks below
        ' do not run after the swap.
        If e.button = 2 Then

            ' a droite
            triangle24_3.Visible = False
            triangle24_4.Visible = True
            ' BringToFront makes the swapped-in piece draw over any sibling controls that overlap
            ' it in the panel.
            triangle24_4.BringToFront()
            ' Returning here skips every snapping check, so the counter, the flags and
            ' triangle24_3's position are all left as they were.
            Return

        End If

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown; a release with any button other than 1
            ' or 2 still falls through to the snapping checks below.
            _mouseDown = False
        End If

        ' remise à zero

        trg1 = 0
        ' The flags must be zero on every drop because later blocks choose what to run from tests
        ' such as trg1 = 0 And trg2 = 0. In each attempt 1 to 3, trg marks the anchor match, trd a
        ' side-neighbour match and trh a lower-neighbour match.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle24_3's own numbers on its g, d and b sides, reset as constants on each
        ' drop. Each one becomes the partner operand that a neighbour's touching edge number is
        ' paired with in the calculation form.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1b = 9

        ' Attempt 1 looks for a placed anchor about 30 units to the left of the drop point, so
        ' that triangle24_3 would sit on the anchor's right and touch its d side.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' With a from 1 to 61 and b in 2, 4 and 6, the names run triangle1_2 through
                ' triangle61_6. Only even-suffixed pieces can serve as anchors, so triangle24_3 is
                ' never matched against itself here.
                triangle = "triangle" & a & "_" & b

                ' Each candidate name costs a full pass over Panel1.Controls, so one scan walks
                ' the control list 61 × 3 = 183 times.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is what every scan in this handler treats as a placed
                        ' piece. The Top test keeps only anchors lying more than one triangle1_1
                        ' height above socle1: if socle1.Top were 500 and that height 53, only
                        ' anchors with Top below 447 would qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character "triangle" prefix, so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d". The
                            ' length 12 only acts as an upper bound.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so couleur1 must already
                            ' name the edge being checked.
                            couleur_triangle()

                            ' couleur oppose

                            If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left + 30) <= 10 And triangle24_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The test above accepts a drop within 10 units on both axes of
                                ' the spot 30 units right of the anchor. For example, an anchor at
                                ' Left 100, Top 200 and a drop at Left 135, Top 195 give offsets 5
                                ' and -5, so the piece snaps to Left 130, Top 200. Only colour 1
                                ' or 4 on the anchor's d side is accepted.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre names the same edge key as couleur1 so chiffrage
                                    ' works on that edge; chiffred is read right after the call.
                                    chiffrage()

                                    ' chiffre2d holds the anchor's number for the first row of the
                                    ' calculation, where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The snap has to be exact because the neighbour checks that
                                    ' follow compare positions with strict equality, such as Left
                                    ' + 30 = ctrl2.Left.
                                    triangle24_3.Top = ctrl.Top

                                    triangle24_3.Left = ctrl.Left + 30

                                    ' Disabling marks triangle24_3 as placed, so later scans by
                                    ' this or other pieces' handlers can treat it as an anchor or
                                    ' neighbour.
                                    triangle24_3.Enabled = False

                                    ' The scan keeps going after a match, so anchors found later
                                    ' in the name order are still tested against the newly snapped
                                    ' position.
                                    trg1 = 1
                                Else

                                    ' A wrong edge colour sends the piece back onto triangle24_2's
                                    ' position and ends the handler. Enabled is not touched, and
                                    ' no form or counter change follows.
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Step 2 of attempt 1 runs only after a snap. It looks for a placed piece exactly 30 units
        ' to the right on the same Top, whose g side must carry colour 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, there is no socle1 height condition here, so
                            ' a neighbour at any height counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' There is no tolerance here: after snapping to Left 130, Top 200,
                                ' the neighbour must sit at exactly Left 160, Top 200.
                                If triangle24_3.Left + 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of the second
                                        ' row, paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A mismatched neighbour undoes the whole snap: the
                                        ' position goes back, and Enabled is set True again
                                        ' because the anchor step had disabled the piece.
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Step 3 looks for a placed piece exactly 53 units below with the same Left, whose h side
        ' must carry colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' For example, after a snap to Top 200, Left 130, only a piece at
                                ' Top 253, Left 130 is checked.
                                If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three attempts as the operand
                                        ' of the third row, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' The collision check sends the piece back if any placed odd-suffixed piece,
        ' triangle<n>_<1|3|5>, sits at exactly the same Top and Left. It runs whether or not
        ' attempt 1 snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is needed because triangle24_3 falls inside this
                            ' name range (h = 24, i = 3). Once the snap has disabled it, it would
                            ' always match its own position.
                            If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                triangle24_3.Enabled = True
                                triangle24_3.Top = triangle24_2.Top
                                triangle24_3.Left = triangle24_2.Left
                                triangle24_3.Enabled = True
                                ' This exit leaves the flags set but unused, and the counter is
                                ' not incremented.
                                Return
                            End If
                        End If
                    End If
                Next

            Next
        Next

        If trg1 = 1 Then

            ' Each successful drop opens a separate calculseul instance. Nothing in this handler
            ' keeps a reference to it once it ends.
            Dim calculseul1 As New calculseul

            ' The form is shown before its fields are filled, so the texts are written onto an
            ' already visible window.
            calculseul1.Show()


            ' operation picks the operator for every row: 1 for "+", 2 for "-", 3 for "x" and 4
            ' for ":". Any other value leaves chiffre1, chiffre2 and signe1 as the new form has
            ' them.
            If operation = 1 Then
                ' Row 1 pairs the anchor's d number with this piece's g number, since the anchor
                ' lies on this piece's left.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first so the difference is never negative. With chiffre2d
                ' = 3 and chiffre1g = 6 the row reads 6 - 3; equal values take the Else branch and
                ' give the same row.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so Rnd() * 2 + 1 lies in [1, 3) and Int gives 1 or 2 about
                ' equally often. Only the display order of the two factors changes, not the
                ' product.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first; with 8 and 2 the row reads 8 : 2,
                ' but nothing here ensures that the division comes out even.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d.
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
                    ' The order is drawn afresh for each row, so the rows of one form can show
                    ' their factors in different orders.
                    mul = Int(Rnd() * 2 + 1)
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
            ' Row 3 is filled only when the lower neighbour matched. It pairs chiffre4h with this
            ' piece's chiffre1b.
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
                    mul = Int(Rnd() * 2 + 1)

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
            ' intervention pour autoriser les new panels a effectuer des calculs

            If trd1 = 0 Then

                ' An absent neighbour's row shows "/" in both operands and in the result, and the
                ' disabled result box cannot be typed into.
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

            ' The total is disabled only when both extra rows are absent, leaving a single
            ' operation with nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each operand of a used row gets a prefix label;
            ' nombrechiffre = 3 gives "3 x". The m labels of unused rows keep the form's own text.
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


        ' Attempt 2 runs only when attempt 1 found no anchor. The anchor must now lie about 30
        ' units to the right of the drop point, so triangle24_3 sits on its left and touches its g
        ' side.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' couleur oppose

                                If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left - 30) <= 10 And triangle24_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' For example, an anchor at Left 100, Top 200 and a drop at
                                    ' Left 75, Top 208 give offsets 5 and 8, so the piece snaps to
                                    ' Left 70, Top 200. Only colour 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's number for row 1 of this
                                        ' form, where it is paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle24_3.Top = ctrl.Top

                                        triangle24_3.Left = ctrl.Left - 30
                                        triangle24_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Step 2 of attempt 2 looks for a placed piece exactly 30 units further left on the
            ' same Top, whose d side must carry colour 1 or 4. After a snap to Left 70, that means
            ' Left 40.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d is the left neighbour's number, paired
                                            ' with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The lower-neighbour check is the same as in attempt 1 and also writes the shared
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same collision check as in attempt 1, run again against the attempt 2 snap position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next

                Next
            Next



            If trg2 = 1 Then

                ' calculseul2 is filled exactly like the first form, with the operands switched to
                ' match the mirrored layout.
                Dim calculseul2 As New calculseul

                calculseul2.Show()

                If operation = 1 Then
                    ' Row 1 pairs the anchor's g number with this piece's d number, since the
                    ' anchor lies on this piece's right.
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first form, the larger operand goes first for subtraction.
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
                    mul = Int(Rnd() * 2 + 1)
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

                ' Row 2 pairs the left neighbour's chiffre3d with this piece's chiffre1g.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' Row 3 is built the same way in all three forms, from chiffre4h and chiffre1b.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' Unused rows are marked "/" and disabled exactly as in the first form.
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
                ' Operand prefixes follow the same rule as in the first form, limited to the rows
                ' that are in use.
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


        ' Attempt 3 runs only when neither side attempt snapped. The anchor lies below the drop
        ' point, and triangle24_3 is placed 53 units above it, touching its h side.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' couleur oppose

                                If triangle24_3.Top - ctrl.Top + 53 <= 10 And triangle24_3.Top - ctrl.Top + 53 >= -10 And triangle24_3.Left - ctrl.Left <= 10 And triangle24_3.Left - ctrl.Left >= -10 Then
                                    ' The test above allows 10 units of slack around the spot 53
                                    ' units above the anchor. An anchor at Top 300, Left 100 and a
                                    ' drop at Top 250, Left 104 give 250 - 300 + 53 = 3 and 4, so
                                    ' the piece snaps to Top 247, Left 100.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the anchor's number for row 1, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle24_3.Top = ctrl.Top - 53

                                        triangle24_3.Left = ctrl.Left

                                        triangle24_3.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Step 2 of attempt 3 checks the left side: a placed piece exactly 30 units to the
            ' left on the same Top, whose d side must carry colour 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Step 3 checks the right side: a piece exactly 30 units to the right whose g side
            ' must carry colour 2 or 4. It sets the same trd3 flag as the left-side match.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle24_3.Left + 30 = ctrl3.Left And triangle24_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same collision check as in the other two attempts, run against the attempt 3 snap
            ' position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg3 = 1 Then

                ' The third form takes its first row from the anchor below and its second row from
                ' a side match.
                Dim calculseul3 As New calculseul

                calculseul3.Show()


                If operation = 1 Then
                    ' Row 1 pairs the lower anchor's h number with this piece's b number.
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
                    mul = Int(Rnd() * 2 + 1)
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
                        ' Row 2 reads chiffre3d and pairs it with chiffre1g.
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Row 3 is filled only when trh3 is 1.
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
                        mul = Int(Rnd() * 2 + 1)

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
                ' intervention pour autoriser les new panels a effectuer des calculs

                If trd3 = 0 Then

                    ' Unused rows are marked "/" and disabled exactly as in the other two forms.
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

                ' Operand prefixes follow the same rule as in the first form.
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


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per drop that snapped to an anchor. Every rejection that
            ' returned earlier never reaches this point, so a refused placement is not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor was in range for any attempt, so the piece is put back on triangle24_2's
            ' position. It was never disabled on this path, so Enabled needs no reset.
            triangle24_3.Top = triangle24_2.Top
            triangle24_3.Left = triangle24_2.Left
        End If
    End Sub

End Class
