Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub in this handler skips the counter update at the end, so a drop is counted
    ''' only when it runs to the bottom with trg1, trg2 or trg3 set to 1.
    ''' </summary>
    Private Sub triangle2_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_5.MouseUpEvent

        ' A right click swaps in triangle2_6 and leaves the handler, so no snap check below runs for
        ' triangle2_5.
        If e.button = 2 Then

            triangle2_5.Visible = False
            triangle2_6.Visible = True
            ' BringToFront puts triangle2_6 above any overlapping controls in Panel1's z-order, so
            ' it is not hidden behind pieces already on the board.
            triangle2_6.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then

            ' The drag flag is cleared only for the left button. A release with any button other
            ' than 1 or 2 leaves it unchanged and still goes through all the snap checks below.
            _mouseDown = False

        End If



        ' These nine flags live at form level and would otherwise keep values from the previous
        ' drop. trg1/trg2/trg3 record which snap mode succeeded, and the matching d and h flags
        ' record extra neighbours found in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed values for triangle2_5's own sides. Each is paired with the value read from a
        ' neighbour: 1g with a neighbour's right side, 1d with a neighbour's left side, and 1b
        ' with the piece below.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 8

        ' Candidate anchors are names triangle1_2 through triangle61_6 with even suffixes only.
        ' triangle2_5 can never be its own anchor because its suffix 5 is odd. Every name is
        ' compared against every control in Panel1, so the scan costs 61 × 3 × Controls.Count
        ' comparisons.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For example a = 14 and b = 4 give the name "triangle14_4".
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then


                        ' Disabled controls are treated as pieces already placed. The height test
                        ' skips pieces sitting too low: with socle1.Top = 500 and
                        ' triangle1_1.Height = 50, a piece at Top 460 fails because 460 is not
                        ' below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is 8 characters, so Mid from position 9 yields the
                            ' suffix. The length 12 only has to exceed any suffix length.
                            ' "triangle14_4" becomes "14_4", giving couleur1 = "coul14_4d" for the
                            ' anchor's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 already set, and couleur is
                            ' tested right after. Its value is therefore only meaningful straight
                            ' after this call.
                            couleur_triangle()


                            ' Tolerance test against the spot 30 px right of the anchor. With the
                            ' anchor at Left 100, Top 200 and a drop at Left 135, Top 195, the
                            ' differences are 5 and -5, both within ±10, so the drop qualifies.
                            If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left + 30) <= 10 And triangle2_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' Across the whole handler, colour code 4 is accepted on every
                                ' side. Code 1 is accepted only on a g side, 2 only on a d side
                                ' and 3 only on an h side. Any other code rejects the drop.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre gets the same key as couleur1 before chiffrage runs.
                                    ' chiffred is read immediately afterwards and copied into
                                    ' chiffre2d for the form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap scans below compare positions with strict
                                    ' equality, not with tolerance. In the example the piece lands
                                    ' at Left 130, Top 200.
                                    triangle2_5.Top = ctrl.Top
                                    triangle2_5.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed for every later scan.
                                    ' This is why the overlap check below has to exclude
                                    ' triangle2_5 by name.
                                    triangle2_5.Enabled = False

                                    trg1 = 1

                                Else

                                    ' A wrong colour on the anchor sends the piece back to the
                                    ' spot given by triangle2_2's Top and Left and ends the
                                    ' handler without counting the drop.
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    Exit Sub


                                End If
                            End If


                        End If

                    End If

                Next

            Next


        Next


        ' The neighbour scans run only after a snap in this mode, because they measure from
        ' triangle2_5's snapped position.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            ' Unlike the anchor scan, the neighbour scans apply no height filter
                            ' against socle1. Any disabled piece at the exact spot counts.
                            If ctrl2.Enabled = False Then


                                ' The piece to the right touches triangle2_5's right side with its
                                ' own left side, so its "g" colour key is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact match only. With triangle2_5 snapped at Left 130, Top 200,
                                ' the right neighbour must sit at Left 160, Top 200.
                                If triangle2_5.Left + 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the form's
                                        ' second row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' triangle2_5 was disabled by the snap above, so a
                                        ' rejection here must re-enable it. Otherwise it would
                                        ' stay marked as placed while sitting at the home
                                        ' position.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left

                                        triangle2_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If


                        End If

                    Next


                Next


            Next
        End If


        ' Looks for a piece directly below the snapped triangle2_5, reading that piece's "h"
        ' colour key.
        If trg1 = 1 Then


            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' With triangle2_5 at Left 130, Top 200, the piece below must be
                                ' exactly at Left 130, Top 253.
                                If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is later paired with chiffre1b in the form's
                                        ' third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left

                                        triangle2_5.Enabled = True

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If


                    Next

                Next

            Next

        End If


        ' Overlap check on odd-suffix names triangle1_1 through triangle61_5. It runs in this mode
        ' whether or not a snap happened. Any disabled one sitting exactly where triangle2_5 now
        ' is cancels the drop.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is required: triangle2_5 has an odd suffix, may be
                            ' disabled after snapping, and always matches its own position.
                            If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then


                                ' Re-enabling undoes the placed mark set by a snap, so the piece
                                ' at home is not counted as on the board by later scans.
                                triangle2_5.Enabled = True

                                triangle2_5.Top = triangle2_2.Top
                                triangle2_5.Left = triangle2_2.Left

                                triangle2_5.Enabled = True

                                Exit Sub


                            End If
                        End If

                    End If

                Next

            Next

        Next


        ' The form is built only after every rejection path has been passed, so a shown form
        ' always matches a drop that stays in place.
        If trg1 = 1 Then

            ' A new calculseul is created on each successful drop. Show is non-modal, so the
            ' handler carries on and fills the labels after the form is already visible.
            Dim calculdroite As New calculseul
            calculdroite.Show()

            ' operation chooses the sign: 1 is +, 2 is -, 3 is x and 4 is :. Row 1 pairs the
            ' anchor's value chiffre2d with triangle2_5's chiffre1g. Any other operation value
            ' leaves row 1's operands and sign unset.
            If operation = 1 Then

                calculdroite.chiffre1.Text = chiffre2d
                calculdroite.chiffre2.Text = chiffre1g

                calculdroite.signe1.Text = ("+")


            ElseIf operation = 2 Then

                ' The larger value goes first. With chiffre2d = 1 and chiffre1g = 2 the row reads
                ' 2 - 1, and with chiffre2d = 3 it reads 3 - 2.
                If chiffre2d > chiffre1g Then

                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g

                Else

                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d

                End If


                calculdroite.signe1.Text = ("-")


            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g

                Else

                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d

                End If

                calculdroite.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' As with subtraction, the larger value is the dividend. Values 2 and 6 display as
                ' 6 : 2 whichever side each came from.
                If chiffre2d > chiffre1g Then

                    calculdroite.chiffre1.Text = chiffre2d
                    calculdroite.chiffre2.Text = chiffre1g

                Else

                    calculdroite.chiffre1.Text = chiffre1g
                    calculdroite.chiffre2.Text = chiffre2d

                End If

                calculdroite.signe1.Text = ":"

            End If


            ' Row 2 exists only when a right neighbour was accepted. It pairs that neighbour's
            ' chiffre3g with chiffre1d, following the same per-operation ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculdroite.chiffre3.Text = chiffre3g
                    calculdroite.chiffre4.Text = chiffre1d
                    calculdroite.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d

                    Else

                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g

                    End If

                    calculdroite.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then
                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d

                    Else

                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g

                    End If

                    calculdroite.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculdroite.chiffre3.Text = chiffre3g
                        calculdroite.chiffre4.Text = chiffre1d

                    Else

                        calculdroite.chiffre3.Text = chiffre1d
                        calculdroite.chiffre4.Text = chiffre3g

                    End If

                    calculdroite.signe2.Text = ":"

                End If


            End If

            ' Row 3 pairs the lower piece's chiffre4h with chiffre1b, again larger-first for - and
            ' : and in random order for x.
            If trh1 = 1 Then


                If operation = 1 Then

                    calculdroite.chiffre5.Text = chiffre4h
                    calculdroite.chiffre6.Text = chiffre1b
                    calculdroite.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b

                    Else

                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h

                    End If

                    calculdroite.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then
                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b

                    Else

                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h

                    End If

                    calculdroite.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculdroite.chiffre5.Text = chiffre4h
                        calculdroite.chiffre6.Text = chiffre1b

                    Else

                        calculdroite.chiffre5.Text = chiffre1b
                        calculdroite.chiffre6.Text = chiffre4h

                    End If

                    calculdroite.signe3.Text = ":"

                End If

            End If

            ' A missing neighbour shows "/" for both operands and the result, and the result box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculdroite.chiffre3.Text = "/"
                calculdroite.chiffre4.Text = "/"
                calculdroite.resultat2.Text = "/"
                calculdroite.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculdroite.chiffre5.Text = "/"
                calculdroite.chiffre6.Text = "/"
                calculdroite.resultat3.Text = "/"
                calculdroite.resultat3.Enabled = False
            End If

            ' The total is blocked only when both extra rows are missing. With at least one extra
            ' row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculdroite.total.Text = "/"
                calculdroite.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label present gets a "<nombrechiffre> x"
            ' prefix. Labels for missing rows are left alone because their operands are already
            ' "/".
            If chiffremultiple = 1 Then

                calculdroite.m1.Text = nombrechiffre & " x"
                calculdroite.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculdroite.m3.Text = nombrechiffre & " x"
                    calculdroite.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculdroite.m5.Text = nombrechiffre & " x"
                    calculdroite.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If


        ' Second mode, tried only when no anchor accepted the first. triangle2_5 snaps to the left
        ' of an anchor, touching that anchor's left side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's left side now touches triangle2_5, so its "g" key
                                ' is read. For "triangle14_4" this is "coul14_4g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Tolerance test against the spot 30 px left of the anchor. With
                                ' the anchor at Left 100, Top 200, a drop at Left 65, Top 204
                                ' passes with differences -5 and 4 and snaps to Left 70, Top 200.
                                If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left - 30) <= 10 And triangle2_5.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle2_5.Top = ctrl.Top
                                        triangle2_5.Left = ctrl.Left - 30

                                        triangle2_5.Enabled = False

                                        ' gauche is set only in this mode and is never cleared by
                                        ' this handler, so it keeps its value across later drops.
                                        trg2 = 1
                                        gauche = 1


                                    Else


                                        ' Same rejection as in the first mode: back to
                                        ' triangle2_2's spot, with the drop not counted.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left

                                        Exit Sub

                                    End If


                                End If


                            End If
                        End If

                    Next

                Next


            Next


            ' With triangle2_5 now left of its anchor, the extra side neighbour is looked for on
            ' triangle2_5's left.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With triangle2_5 at Left 70, Top 200, the left neighbour
                                    ' must be exactly at Left 40, Top 200, and its "d" side is the
                                    ' one touching.
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left

                                            triangle2_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If


                            End If

                        Next


                    Next


                Next
            End If


            ' The check for a piece below uses the same exact 53 px offset as in the first mode.
            If trg2 = 1 Then


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left

                                            triangle2_5.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' The same overlap rejection as in the first mode, applied to the second-mode snap
            ' position.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then


                                    triangle2_5.Enabled = True

                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left

                                    triangle2_5.Enabled = True

                                    Exit Sub


                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 here pairs the anchor's chiffre2g with chiffre1d. Row 2 pairs a left
            ' neighbour's chiffre3d with chiffre1g. The ordering rules per operation match the
            ' first mode.
            If trg2 = 1 Then

                Dim calculgauche As New calculseul
                calculgauche.Show()

                If operation = 1 Then

                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d

                    calculgauche.signe1.Text = ("+")


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d

                    Else

                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g

                    End If


                    calculgauche.signe1.Text = ("-")


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d

                    Else

                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g

                    End If

                    calculgauche.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d

                    Else

                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g

                    End If

                    calculgauche.signe1.Text = ":"

                End If


                ' Row 2 is filled only when the left-neighbour scan accepted a piece.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else

                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d

                        End If

                        calculgauche.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else

                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d

                        End If

                        calculgauche.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else

                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d

                        End If

                        calculgauche.signe2.Text = ":"

                    End If


                End If

                If trh2 = 1 Then


                    If operation = 1 Then

                        calculgauche.chiffre5.Text = chiffre4h
                        calculgauche.chiffre6.Text = chiffre1b
                        calculgauche.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b

                        Else

                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h

                        End If

                        calculgauche.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b

                        Else

                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h

                        End If

                        calculgauche.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculgauche.chiffre5.Text = chiffre4h
                            calculgauche.chiffre6.Text = chiffre1b

                        Else

                            calculgauche.chiffre5.Text = chiffre1b
                            calculgauche.chiffre6.Text = chiffre4h

                        End If

                        calculgauche.signe3.Text = ":"

                    End If

                End If

                ' The same "/" placeholders and disabled result boxes apply to any row whose
                ' neighbour is missing.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If


                If chiffremultiple = 1 Then

                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' Third mode, tried only when neither side snap succeeded. triangle2_5 snaps on top of an
        ' anchor and touches its "h" side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The test checks that Top lies within 10 of ctrl.Top - 53 and
                                ' Left within 10 of ctrl.Left. With the anchor at Left 100, Top
                                ' 300, a drop at Left 95, Top 250 gives 3 and -5 and snaps to Left
                                ' 100, Top 247.
                                If triangle2_5.Top - ctrl.Top + 53 <= 10 And triangle2_5.Top - ctrl.Top + 53 >= -10 And triangle2_5.Left - ctrl.Left <= 10 And triangle2_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row 1 of this
                                        ' mode's form.
                                        chiffre2h = chiffreh
                                        triangle2_5.Top = ctrl.Top - 53
                                        triangle2_5.Left = ctrl.Left
                                        triangle2_5.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next


            ' The side scans measure from the snapped top position: a piece 30 px to the left
            ' offers its "d" side.
            If trg3 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With triangle2_5 at Left 100, Top 247, the left neighbour
                                    ' must be exactly at Left 70, Top 247.
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left

                                            triangle2_5.Enabled = True

                                            Exit Sub

                                        End If


                                    End If


                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' This scan looks for a piece exactly 30 px to the right at the same Top and checks
            ' that piece's "g" colour.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle2_5.Left + 30 = ctrl3.Left And triangle2_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left

                                            triangle2_5.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If


            ' The same overlap rejection as in the other modes, applied to the third-mode snap
            ' position.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then


                                    triangle2_5.Enabled = True

                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left

                                    triangle2_5.Enabled = True

                                    Exit Sub


                                End If
                            End If

                        End If

                    Next

                Next

            Next


            ' Row 1 pairs the lower anchor's chiffre2h with chiffre1b. Row 2 uses chiffre3d with
            ' chiffre1g when trd3 is set.
            If trg3 = 1 Then

                Dim calculhaut As New calculseul
                calculhaut.Show()

                If operation = 1 Then

                    calculhaut.chiffre1.Text = chiffre2h
                    calculhaut.chiffre2.Text = chiffre1b

                    calculhaut.signe1.Text = ("+")


                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b

                    Else

                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h

                    End If


                    calculhaut.signe1.Text = ("-")


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b

                    Else

                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h

                    End If

                    calculhaut.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculhaut.chiffre1.Text = chiffre2h
                        calculhaut.chiffre2.Text = chiffre1b

                    Else

                        calculhaut.chiffre1.Text = chiffre1b
                        calculhaut.chiffre2.Text = chiffre2h

                    End If

                    calculhaut.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calculhaut.chiffre3.Text = chiffre3d
                        calculhaut.chiffre4.Text = chiffre1g
                        calculhaut.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g

                        Else

                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d

                        End If

                        calculhaut.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g

                        Else

                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d

                        End If

                        calculhaut.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculhaut.chiffre3.Text = chiffre3d
                            calculhaut.chiffre4.Text = chiffre1g

                        Else

                            calculhaut.chiffre3.Text = chiffre1g
                            calculhaut.chiffre4.Text = chiffre3d

                        End If

                        calculhaut.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then


                    If operation = 1 Then

                        calculhaut.chiffre5.Text = chiffre4h
                        calculhaut.chiffre6.Text = chiffre1b
                        calculhaut.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b

                        Else

                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h

                        End If

                        calculhaut.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)


                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b

                        Else

                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h

                        End If

                        calculhaut.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculhaut.chiffre5.Text = chiffre4h
                            calculhaut.chiffre6.Text = chiffre1b

                        Else

                            calculhaut.chiffre5.Text = chiffre1b
                            calculhaut.chiffre6.Text = chiffre4h

                        End If

                        calculhaut.signe3.Text = ":"

                    End If

                End If

                ' The missing-row placeholders follow the same rules as in the other two forms.
                If trd3 = 0 Then
                    calculhaut.chiffre3.Text = "/"
                    calculhaut.chiffre4.Text = "/"
                    calculhaut.resultat2.Text = "/"
                    calculhaut.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculhaut.chiffre5.Text = "/"
                    calculhaut.chiffre6.Text = "/"
                    calculhaut.resultat3.Text = "/"
                    calculhaut.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If


                If chiffremultiple = 1 Then

                    calculhaut.m1.Text = nombrechiffre & " x"
                    calculhaut.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculhaut.m3.Text = nombrechiffre & " x"
                        calculhaut.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculhaut.m5.Text = nombrechiffre & " x"
                        calculhaut.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No anchor accepted the drop in any mode, so the piece returns to triangle2_2's spot and
        ' stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle2_5.Top = triangle2_2.Top
            triangle2_5.Left = triangle2_2.Left

        End If

        ' Exactly one mode can succeed per drop, because each later mode runs only when the
        ' earlier flags are 0. The counter therefore goes up by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
