' Handles the release of the draggable triangle33_5 piece in Panel1 and decides whether it may
' stay where it was dropped. A right-button release swaps it for triangle33_6. Any other release
' tries three placements in turn, each against one disabled triangle: the anchor to the left, then
' to the right, then below. Each test sets couleur1 before couleur_triangle and reads couleur
' afterwards, and sets chiffre before chiffrage and reads chiffreg, chiffred or chiffreh
' afterwards. A successful placement fills a new calculseul form with up to three operand pairs
' and raises compteurtriangle. A colour mismatch or an overlap sends the piece back to
' triangle33_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early exit jumps to the suite2/fin labels at the end, which skips the counter update.
    ''' The trg/trd/trh flags and the chiffre fields are shared with the rest of the class, so their
    ''' values stay visible after the handler returns.
    ''' </summary>
    Private Sub triangle33_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_5.MouseUpEvent
        ' With button value 2, triangle33_6 takes the place of this piece on screen and the
        ' handler stops at once. No placement test runs for that release.
        If e.button = 2 Then
            triangle33_5.Visible = False
            triangle33_6.Visible = True
            triangle33_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. Any value other than 1 or 2 skips this step and
        ' still goes through the placement tests.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags must be cleared on every release because the code below uses them to
        ' choose which pass runs and which rows of the calculation form are filled. trgN marks
        ' that pass N found its anchor, and trdN and trhN mark the second and third neighbours of
        ' that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers on this piece's own edges. Each filled row of the
        ' calculation form pairs one of them with a neighbour's number: chiffre1g, chiffre1d or
        ' chiffre1b, depending on the pass and the row.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 9


        ' Pass 1 looks for an anchor among the names triangle1_2 through triangle61_6 with an even
        ' second index. For each of these 183 names the whole of Panel1.Controls is scanned, so
        ' the work grows with the number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4". Names with no matching
                ' control on the panel are simply never matched.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls can serve as anchors, which is the same state
                        ' this handler gives a piece once it snaps into place. Controls lower than
                        ' socle1.Top minus one triangle1_1 height are also ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has eight characters, so Mid from position 9 returns the
                            ' index part. For example, "triangle12_4" becomes "coul12_4d". The
                            ' length of 12 always covers the longest suffix, such as "61_6".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test below relies on the value left in couleur by this
                            ' call for the code name just stored in couleur1.
                            couleur_triangle()
                            ' The drop position is accepted within 10 pixels of the spot 30 pixels
                            ' to the right of the anchor. For example, an anchor at Top 100 and
                            ' Left 200 gives a target of (100, 230). A drop at (105, 236) gives
                            ' differences of 5 and 6, so it is accepted and then snapped.
                            If triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left + 30) <= 10 And triangle33_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the anchor's "d" code, only couleur values 3 and 4 are
                                ' accepted. Any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the code stored in chiffre, and the number
                                    ' is taken from chiffred right after the call. That number
                                    ' becomes the first operand pair's partner for chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly onto the grid and is disabled. The
                                    ' later neighbour tests depend on this, because they compare
                                    ' positions with exact equality.
                                    triangle33_5.Top = ctrl.Top
                                    triangle33_5.Left = ctrl.Left + 30
                                    triangle33_5.Enabled = False
                                    trg1 = 1
                                    ' After a hit, the jump goes to the next control in the For
                                    ' Each rather than leaving the loops, so the scan carries on.
                                    GoTo suite


                                Else ' pour palier au false sur les panels ext (marron)
                                    ' On a colour mismatch the piece returns to triangle33_2's
                                    ' position and the handler ends. That skips passes 2 and 3 and
                                    ' the counter.
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    GoTo suite2

                                End If
                            End If
                        End If
                    End If
' This label sits just before Next, so jumping here moves on to the next control of Panel1.
suite:
                Next
            Next
        Next

        ' The second-neighbour test runs only once pass 1 has snapped the piece. It looks for a
        ' disabled even-index piece whose left edge is exactly 30 pixels to the right of this
        ' piece, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the neighbour's "g" code is checked, not its "d" code.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No 10-pixel tolerance is used here, because both pieces already
                                ' sit on snapped positions.
                                If triangle33_5.Left + 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                    ' For the "g" code, couleur values 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g goes into row 2 of the form, paired with this
                                        ' piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled when it snapped, so a mismatch
                                        ' here must enable it again along with moving it home.
                                        ' Otherwise it could not be dragged afterwards.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        GoTo fin


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third test looks for a disabled even-index piece exactly 53 pixels lower, at the
        ' same Left, and checks its "h" code.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, a piece snapped at Top 100 and Left 230 needs a
                                ' neighbour at exactly Top 153 and Left 230.
                                If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                    ' For the "h" code, couleur values 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 of the form, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' On a mismatch the piece is moved home and enabled again,
                                        ' and the handler ends without counting.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        triangle33_5.Enabled = True
                                        GoTo fin


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' This overlap check runs whether or not pass 1 succeeded. It rejects the drop if a
        ' disabled piece with an odd second index (1, 3 or 5) sits at exactly the same Top and
        ' Left.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle33_5 itself has an odd index and is disabled after snapping,
                            ' so it has to be excluded by name. Otherwise it would always match
                            ' its own position.
                            If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle33_5" Then
                                ' The piece is enabled and moved back to triangle33_2's position,
                                ' and the jump to fin skips the calculation form and the counter.
                                triangle33_5.Enabled = True
                                triangle33_5.Top = triangle33_2.Top
                                triangle33_5.Left = triangle33_2.Left
                                triangle33_5.Enabled = True
                                GoTo fin
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is created and shown for each accepted placement. Timer2 is
        ' started and valide is set to "1" at the same moment.
        If trg1 = 1 Then
            Dim calcul2 = New calculseul
            calcul2.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' The shared field operation selects the sign. Value 1 gives "+" with the anchor's
            ' number first. A value outside 1 to 4 leaves the row's operands and sign unset.
            If operation = 1 Then


                calcul2.chiffre1.Text = chiffre2d

                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-", the larger value is written first. For example, chiffre2d = 4 and
                ' chiffre1g = 6 fail the test, so the row reads 6 - 4. Equal values take the Else
                ' branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g

                    calcul2.chiffre2.Text = chiffre2d

                End If
                calcul2.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. For example, Rnd =
                ' 0.7 gives Int(2.4) = 2, which swaps the operand order. The order of the two
                ' factors is therefore random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then


                    calcul2.chiffre1.Text = chiffre2d

                    calcul2.chiffre2.Text = chiffre1g

                Else


                    calcul2.chiffre1.Text = chiffre1g

                    calcul2.chiffre2.Text = chiffre2d

                End If


                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' For ":", the larger value is written first, as with subtraction.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g

                    calcul2.chiffre2.Text = chiffre2d

                End If
                calcul2.signe1.Text = ":"
            End If


            ' Row 2 is filled only if the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d and follows the same rules for sign and order as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else

                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calcul2.chiffre3.Text = chiffre3g

                        calcul2.chiffre4.Text = chiffre1d
                    Else

                        calcul2.chiffre3.Text = chiffre1d

                        calcul2.chiffre4.Text = chiffre3g

                    End If

                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else

                        calcul2.chiffre3.Text = chiffre1d

                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = ":"


                End If

            End If

            ' Row 3 is filled only if the lower neighbour matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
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


            ' A missing right-hand neighbour leaves row 2 shown as "/", and its result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If

            ' A missing lower neighbour blocks row 3 in the same way.
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. A single filled row
            ' leaves no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get the prefix only if their neighbour
            ' matched.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        'deuxieme test
        If trg1 = 0 Then
            ' Pass 2 runs only when pass 1 found no anchor. It mirrors pass 1, with the piece
            ' placed 30 pixels to the left of an even-index anchor, and it checks the anchor's "g"
            ' code instead of its "d" code.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "g" code is tested here, and only couleur values 2
                                ' and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (anchor Top, anchor Left − 30), with a tolerance
                                ' of ±10. For example, an anchor at (100, 200) accepts a drop at
                                ' (96, 178), which snaps to (100, 170).
                                If triangle33_5.Top - ctrl.Top <= 10 And triangle33_5.Top - ctrl.Top >= -10 And triangle33_5.Left - (ctrl.Left - 30) <= 10 And triangle33_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number lands in chiffre2g and becomes row
                                        ' 1's partner for chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle33_5.Top = ctrl.Top
                                        triangle33_5.Left = ctrl.Left - 30
                                        triangle33_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this pass.
                                        gauche = 1
                                        GoTo suite5
                                    Else
                                        ' On a mismatch the piece returns home and the handler
                                        ' ends. The piece has not been disabled in this branch, so
                                        ' it is not enabled again.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        GoTo suite2
                                    End If
                                End If
                            End If
                        End If
suite5:
                    Next
                Next
            Next

            ' The second neighbour in pass 2 must have its right edge position exactly 30 pixels
            ' to the left (Left − 30) at the same Top. Its "d" code is checked, with couleur
            ' values 3 and 4 accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d goes into row 2 of the form, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece is disabled by this point, so a rejection
                                            ' moves it home and enables it again before ending.
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            GoTo fin


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour test is the same as in pass 1: exactly 53 pixels lower, the "h"
            ' code, couleur values 1 or 4. It reuses the shared field chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle33_5.Top + 53 = ctrl3.Top And triangle33_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            ' On a mismatch the piece goes home, is enabled again,
                                            ' and the handler ends without counting.
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            GoTo fin


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The same overlap check against odd-index pieces is repeated, now at the position
            ' that pass 2 may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True

                                    GoTo fin
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The pass 2 form is built as in pass 1, but row 1 pairs chiffre2g with chiffre1d.
            ' Timer2 and valide are set in the same way.
            If trg2 = 1 Then
                Dim calcul5 = New calculseul
                calcul5.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then


                    calcul5.chiffre1.Text = chiffre2g

                    calcul5.chiffre2.Text = chiffre1d
                    calcul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value comes first for subtraction, so the displayed difference is
                    ' never negative.
                    If chiffre2g > chiffre1d Then
                        calcul5.chiffre1.Text = chiffre2g
                        calcul5.chiffre2.Text = chiffre1d
                    Else
                        calcul5.chiffre1.Text = chiffre1d

                        calcul5.chiffre2.Text = chiffre2g

                    End If
                    calcul5.signe1.Text = "-"


                ElseIf operation = 3 Then
                    ' The random draw of 1 or 2 decides the order of the factors, as in pass 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        calcul5.chiffre1.Text = chiffre2g

                        calcul5.chiffre2.Text = chiffre1d
                    Else


                        calcul5.chiffre1.Text = chiffre1d

                        calcul5.chiffre2.Text = chiffre2g
                    End If


                    calcul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' For division the larger operand is again placed first.
                    If chiffre2g > chiffre1d Then
                        calcul5.chiffre1.Text = chiffre2g
                        calcul5.chiffre2.Text = chiffre1d
                    Else
                        calcul5.chiffre1.Text = chiffre1d

                        calcul5.chiffre2.Text = chiffre2g

                    End If
                    calcul5.signe1.Text = ":"
                End If

                ' Row 2 of pass 2 pairs chiffre3d, from the left-hand neighbour, with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                        calcul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g

                            calcul5.chiffre4.Text = chiffre3d

                        End If
                        calcul5.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            calcul5.chiffre3.Text = chiffre3d

                            calcul5.chiffre4.Text = chiffre1g
                        Else

                            calcul5.chiffre3.Text = chiffre1g

                            calcul5.chiffre4.Text = chiffre3d


                        End If

                        calcul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else

                            calcul5.chiffre3.Text = chiffre1g

                            calcul5.chiffre4.Text = chiffre3d

                        End If
                        calcul5.signe2.Text = ":"


                    End If

                End If

                ' Row 3 of pass 2 pairs chiffre4h with chiffre1b, as in pass 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                        calcul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else

                            calcul5.chiffre5.Text = chiffre1b

                            calcul5.chiffre6.Text = chiffre4h

                        End If
                        calcul5.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul5.chiffre5.Text = chiffre4h

                            calcul5.chiffre6.Text = chiffre1b

                        Else

                            calcul5.chiffre5.Text = chiffre1b

                            calcul5.chiffre6.Text = chiffre4h

                        End If

                        calcul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul5.chiffre5.Text = chiffre4h
                            calcul5.chiffre6.Text = chiffre1b
                        Else


                            calcul5.chiffre5.Text = chiffre1b
                            calcul5.chiffre6.Text = chiffre4h


                        End If
                        calcul5.signe3.Text = ":"


                    End If

                End If


                ' Any row whose neighbour was not found is shown as "/" and its result box is
                ' disabled.
                If trd2 = 0 Then
                    calcul5.chiffre3.Text = "/"
                    calcul5.chiffre4.Text = "/"
                    calcul5.resultat2.Text = "/"
                    calcul5.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul5.chiffre5.Text = "/"
                    calcul5.chiffre6.Text = "/"
                    calcul5.resultat3.Text = "/"
                    calcul5.resultat3.Enabled = False
                End If

                ' Only when both extra rows are missing is the total shown as "/" and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul5.total.Text = "/"
                    calcul5.total.Enabled = False
                End If


                ' The nombrechiffre prefix is applied as in pass 1, limited to the rows that are
                ' filled.
                If chiffremultiple = 1 Then
                    calcul5.m1.Text = nombrechiffre & " x"
                    calcul5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul5.m3.Text = nombrechiffre & " x"
                        calcul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul5.m5.Text = nombrechiffre & " x"
                        calcul5.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If


        'troiseme passage

        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither earlier pass found an anchor. Here the anchor lies 53
            ' pixels below the piece, at the same Left, and its "h" code is checked.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The drop must be within 10 pixels of (anchor Top − 53, anchor
                                ' Left). For example, an anchor at (300, 200) accepts a drop at
                                ' (250, 195), since 250 − 300 + 53 = 3 and 195 − 200 = −5. The
                                ' piece then snaps to (247, 200).
                                If triangle33_5.Top - ctrl.Top + 53 <= 10 And triangle33_5.Top - ctrl.Top + 53 >= -10 And triangle33_5.Left - ctrl.Left <= 10 And triangle33_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1's partner for this piece's
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle33_5.Top = ctrl.Top - 53
                                        triangle33_5.Left = ctrl.Left
                                        triangle33_5.Enabled = False
                                        trg3 = 1
                                        GoTo suite6
                                    Else
                                        ' On a mismatch the piece returns home and the handler
                                        ' ends without counting.
                                        triangle33_5.Top = triangle33_2.Top
                                        triangle33_5.Left = triangle33_2.Left
                                        GoTo suite2
                                    End If
                                End If
                            End If
                        End If
suite6:
                    Next
                Next
            Next

            ' The next test looks for a neighbour exactly 30 pixels to the left at the same Top.
            ' Its "d" code must give couleur 3 or 4, and the result lands in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_5.Left - 30 = ctrl2.Left And triangle33_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            ' The piece is disabled after snapping, so a rejection
                                            ' moves it home and enables it again.
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            GoTo fin


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour must sit exactly at Left + 30 at the same Top. Its "g" code
            ' is checked with couleur values 2 or 4, and a match stores chiffre3g and sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_5.Left + 30 = ctrl3.Left And triangle33_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            ' On a mismatch the piece is moved home, enabled
                                            ' again, and the handler ends.
                                            triangle33_5.Top = triangle33_2.Top
                                            triangle33_5.Left = triangle33_2.Left
                                            triangle33_5.Enabled = True
                                            GoTo fin


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The overlap check against odd-index pieces is repeated once more, at the position
            ' pass 3 may have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_5.Top = ctrl4.Top And triangle33_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle33_5" Then
                                    triangle33_5.Enabled = True
                                    triangle33_5.Top = triangle33_2.Top
                                    triangle33_5.Left = triangle33_2.Left
                                    triangle33_5.Enabled = True
                                    GoTo fin
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The pass 3 form opens only if the lower anchor matched. Its row 1 pairs chiffre2h
            ' with chiffre1b.
            If trg3 = 1 Then
                Dim calcul4 = New calculseul
                calcul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then


                    calcul4.chiffre1.Text = chiffre2h

                    calcul4.chiffre2.Text = chiffre1b
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is written first for subtraction.
                    If chiffre2h > chiffre1b Then
                        calcul4.chiffre1.Text = chiffre2h
                        calcul4.chiffre2.Text = chiffre1b
                    Else


                        calcul4.chiffre1.Text = chiffre1b

                        calcul4.chiffre2.Text = chiffre2h

                    End If
                    calcul4.signe1.Text = "-"


                ElseIf operation = 3 Then
                    ' The random 1 or 2 decides the order of the factors.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        calcul4.chiffre1.Text = chiffre2h

                        calcul4.chiffre2.Text = chiffre1b
                    Else


                        calcul4.chiffre1.Text = chiffre1b

                        calcul4.chiffre2.Text = chiffre2h
                    End If


                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' For division the larger value is again placed first.
                    If chiffre2h > chiffre1b Then
                        calcul4.chiffre1.Text = chiffre2h
                        calcul4.chiffre2.Text = chiffre1b
                    Else


                        calcul4.chiffre1.Text = chiffre1b

                        calcul4.chiffre2.Text = chiffre2h


                    End If
                    calcul4.signe1.Text = ":"
                End If

                ' Row 2 here depends on trd3 and pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else


                            calcul4.chiffre3.Text = chiffre1g

                            calcul4.chiffre4.Text = chiffre3d

                        End If
                        calcul4.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul4.chiffre3.Text = chiffre3d


                            calcul4.chiffre4.Text = chiffre1g
                        Else

                            calcul4.chiffre3.Text = chiffre1g

                            calcul4.chiffre4.Text = chiffre3d

                        End If

                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else


                            calcul4.chiffre3.Text = chiffre1g

                            calcul4.chiffre4.Text = chiffre3d

                        End If
                        calcul4.signe2.Text = ":"


                    End If

                End If

                ' Row 3 is filled only if trh3 is 1. It pairs chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else

                            calcul4.chiffre5.Text = chiffre1b

                            calcul4.chiffre6.Text = chiffre4h

                        End If
                        calcul4.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul4.chiffre5.Text = chiffre4h

                            calcul4.chiffre6.Text = chiffre1b

                        Else

                            calcul4.chiffre5.Text = chiffre1b

                            calcul4.chiffre6.Text = chiffre4h

                        End If

                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else


                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h


                        End If
                        calcul4.signe3.Text = ":"


                    End If

                End If


                ' Rows without a matched neighbour are shown as "/" and their result boxes are
                ' disabled.
                If trd3 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If

                ' The total is disabled only when neither extra row is filled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If


                ' The nombrechiffre prefix is added only to the filled rows, as in the earlier
                ' passes.
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter is reached only when no rejection jumped to the end. Any successful pass
        ' adds exactly one, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' If no pass found an anchor, the piece goes back to triangle33_2's position. It was never
        ' disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_5.Top = triangle33_2.Top
            triangle33_5.Left = triangle33_2.Left
        End If
' Both labels mark the end of the handler. Every rejection jumps here, so the counter update above
' is skipped.
suite2:
fin:
    End Sub


End Class
