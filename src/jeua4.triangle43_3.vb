' Handles the release of the draggable triangle piece triangle43_3 on the jeua4 form. It tries to
' snap the piece against an already placed piece on Panel1, checks the other sides the piece then
' touches, and either accepts the drop or sends the piece back to where triangle43_2 sits. Three
' anchor placements are tried in order: anchor on the left, then on the right, then below, and
' each later one runs only when the earlier ones found no anchor. Side checks pass through
' form-level state: couleur1 is set before couleur_triangle() and couleur is read afterwards, and
' chiffre is set before chiffrage() and chiffreg, chiffred or chiffreh is read afterwards. The
' trg, trd and trh flags record which sides matched and decide which rows of a new calculseul
' window are filled or blanked.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mouse-up handler for triangle43_3. A button-2 release swaps in the triangle43_4 picture and
    ''' checks nothing. Any other release runs the placement logic. Each rejection path puts the
    ''' piece back at triangle43_2's Top and Left and leaves the sub at once, so the counter update
    ''' at the end runs only for drops that got past every check.
    ''' </summary>
    Private Sub triangle43_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_3.MouseUpEvent
        ' Button code 2 exchanges the piece for its triangle43_4 counterpart and brings that one
        ' in front of its sibling controls. The exit skips all placement checks and the counter.
        If e.button = 2 Then
            triangle43_3.Visible = False
            triangle43_4.Visible = True
            triangle43_4.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears the drag state kept in _mouseDown. The placement
        ' checks below still run for other button codes.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 on each release, so results from an earlier drop never carry
        ' over. trg1, trg2 and trg3 record which of the three anchor placements succeeded. The trd
        ' and trh flags record further touching sides that passed their colour test.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own numbers for its g, d and b sides. Each one is shown opposite
        ' the number read from the neighbouring side it touches; for example, chiffre1g (3) is
        ' paired with a left anchor's d value.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 4

        ' Phase 1 looks for a placed piece to the left. Only names with an even suffix (_2, _4,
        ' _6) on bases 1 to 61 are tried, which gives 183 names, and each Panel1 control is
        ' compared by name for every one of them.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Controls are matched by name only, so a generated name with no control on Panel1
                ' simply produces no match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled, which is the state this handler
                        ' gives a piece once it snaps. Its Top must also be above socle1.Top minus
                        ' the height of triangle1_1, so controls at or below that line are never
                        ' used as anchors here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so a
                            ' control named triangle12_4 gives couleur1 = "coul12_4d". The colour
                            ' code tested below is read from couleur after couleur_triangle()
                            ' runs. The call happens for every placed candidate, even one that is
                            ' not near the drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 pixels, on both axes, of the slot 30
                            ' pixels to the right of the anchor. Example: an anchor at Left 100,
                            ' Top 200 gives the slot (130, 200). A drop at Left 137, Top 195
                            ' passes (differences 7 and -5), while one at Left 145 fails (15).
                            If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left + 30) <= 10 And triangle43_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 1 and 4 are accepted for an anchor's d side.
                                ' Any other code on an anchor the piece was dropped next to
                                ' rejects the whole drop instead of trying other anchors.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage() turns the same side key into the number left in
                                    ' chiffred. It is kept as chiffre2d for row one of the
                                    ' exercise window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the neighbour scans
                                    ' and the overlap scan compare coordinates with plain equality
                                    ' instead of the 10-pixel tolerance.
                                    triangle43_3.Top = ctrl.Top
                                    triangle43_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans use to recognise other placed pieces.
                                    triangle43_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The drop is rejected: the piece returns to triangle43_2's
                                    ' position, and nothing further is checked or counted.
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' With a left anchor found, the scan looks for a placed piece exactly 30 pixels to the
        ' right at the same Top. That piece's g side faces this piece's d side.
        If trg1 = 1 Then


            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the piece was just snapped to its
                                ' anchor's coordinates. A neighbour even one pixel off is not
                                ' considered at all.
                                If triangle43_3.Left + 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 all pass for a g side. Any other code rejects
                                    ' the drop and re-enables the piece, which undoes the placed
                                    ' state set in the anchor step.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' The neighbour's g number is kept as chiffre3g. It is
                                        ' paired with chiffre1d in row two.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        triangle43_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, a placed piece exactly 53 pixels lower with the same Left is tested through its h
        ' side. That side faces this piece's b side.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                    ' Only codes 2 and 4 are accepted for an h side. A lower
                                    ' neighbour with any other code rejects the drop and
                                    ' re-enables the piece.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number goes to chiffre4h and is
                                        ' paired with chiffre1b in row three.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        triangle43_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the overlap check. Odd-suffix names (_1, _3, _5) are scanned, and a placed one
        ' at exactly this piece's Top and Left means the spot is already taken, so the drop is
        ' undone. It also runs when no anchor was found, and then it compares the unsnapped drop
        ' position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle43_3 has an odd suffix itself and, once disabled, would
                            ' always match its own position. The name test keeps it from rejecting
                            ' itself.
                            If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_3" Then
                                triangle43_3.Enabled = True
                                triangle43_3.Top = triangle43_2.Top
                                triangle43_3.Left = triangle43_2.Left

                                triangle43_3.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next

            Next
        Next
        ' The exercise window is built only for an accepted left-anchor drop. Each touching pair
        ' of sides becomes one row, and its operator is chosen by operation: 1 gives +, 2 gives -,
        ' 3 gives x and 4 gives :.
        If trg1 = 1 Then
            Dim cal As New calculseul
            cal.Show()

            ' Row one pairs the anchor's d number with this piece's g number. For addition the
            ' order is fixed, with the anchor value first.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater goes first. With chiffre2d = 2
                ' and chiffre1g = 3, the row reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If

                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd() lies in [0, 1), so Int(2 *
                ' Rnd() + 1) yields 1 or 2, and 1 keeps the anchor value first. Randomize reseeds
                ' the generator before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If

                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If

            ' Row two is filled only when the right neighbour passed. It pairs that neighbour's g
            ' number with chiffre1d under the same operator and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If

                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If

                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the lower neighbour passed. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If

                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If

                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If
            End If

            ' A row whose side had no matching neighbour shows "/" in both operands and its answer
            ' box. The answer box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' When only row one is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a used row gets nombrechiffre
            ' followed by " x". Row one always gets it; rows two and three get it only if their
            ' side matched.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-----------------------------------------------------------------------------
        If trg1 = 0 Then


            ' Phase 2 is reached only without a left anchor. The anchor is now searched to the
            ' right and read through its g side. The piece goes to the slot 30 pixels to the left
            ' of the anchor, again within 10 pixels on each axis.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 gives the slot (70,
                                ' 200). A drop at Left 62 passes (-8), while one at Left 58 fails
                                ' (-12).
                                If triangle43_3.Top - ctrl.Top <= 10 And triangle43_3.Top - ctrl.Top >= -10 And triangle43_3.Left - (ctrl.Left - 30) <= 10 And triangle43_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 to 4 pass for a g side, the same rule as the
                                    ' right-neighbour test of phase 1. Any other code sends the
                                    ' piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_3.Top = ctrl.Top
                                        triangle43_3.Left = ctrl.Left - 30
                                        triangle43_3.Enabled = False
                                        trg2 = 1
                                        ' Only this path sets gauche to 1; nothing in this handler
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The second side checked is the slot 30 pixels to the left, whose d side faces this
            ' piece's g side. Codes 1 and 4 pass, as for d sides in phase 1, and the number is
            ' kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in phase 1, run on the phase-2 position. It
            ' shares chiffre4h with phase 1 but sets its own flag, trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_3.Top + 53 = ctrl3.Top And triangle43_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as in phase 1, now against the phase-2 snapped
            ' position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left

                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next
            Next
            'affichage des calculs
            If trg2 = 1 Then
                ' In the phase-2 window, row one pairs the right anchor's g number with chiffre1d.
                ' Row two pairs the left neighbour's d number with chiffre1g, and row three pairs
                ' the lower neighbour with chiffre1b.
                Dim cal2 As New calculseul()
                cal2.Show()

                If operation = 1 Then
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The ordering rules match phase 1: the larger value comes first for - and :,
                    ' and a random order is used for x.
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If

                    cal2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If

                    cal2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = ":"
                End If

                ' Row two appears only when the left neighbour passed its d-side test.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If

                        cal2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If

                        cal2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only when the lower neighbour passed its h-side test.
                If trh2 = 1 Then

                    If operation = 1 Then
                        cal2.chiffre5.Text = chiffre4h
                        cal2.chiffre6.Text = chiffre1b
                        cal2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If

                        cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If

                        cal2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = ":"
                    End If

                End If

                ' Unused rows and, when both are unused, the total are blanked and disabled
                ' exactly as in the phase-1 window.
                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal2.total.Text = "/"
                    cal2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same per-row rule as in phase 1, driven
                ' here by trd2 and trh2.
                If chiffremultiple = 1 Then
                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '--------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Phase 3 is reached only when neither side anchor was found. The anchor is a placed
            ' piece below, read through its h side, and the piece is placed 53 pixels above it.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the drop with the slot above the anchor. With
                                ' an anchor Top of 300 the slot is Top 247, so a drop at Top 250
                                ' gives 250 - 300 + 53 = 3 and passes. Left must also be within 10
                                ' of the anchor's Left.
                                If triangle43_3.Top - ctrl.Top + 53 <= 10 And triangle43_3.Top - ctrl.Top + 53 >= -10 And triangle43_3.Left - ctrl.Left <= 10 And triangle43_3.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 and 4 pass for an h side, matching the
                                    ' lower-neighbour tests of the other phases. Any other code
                                    ' sends the piece back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is snapped to exactly 53 pixels above the
                                        ' anchor, so the side scans can again use plain equality.
                                        triangle43_3.Top = ctrl.Top - 53
                                        triangle43_3.Left = ctrl.Left
                                        triangle43_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_3.Top = triangle43_2.Top
                                        triangle43_3.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The left neighbour is checked 30 pixels away through its d side, with codes 1 and 4.
            ' A match fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_3.Left - 30 = ctrl2.Left And triangle43_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is checked 30 pixels away through its g side, with codes 1 to 4.
            ' This check also sets trd3 and stores its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_3.Left + 30 = ctrl3.Left And triangle43_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_3.Top = triangle43_2.Top
                                            triangle43_3.Left = triangle43_2.Left
                                            triangle43_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check, run on the phase-3 snapped position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_3.Top = ctrl4.Top And triangle43_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle43_3" Then
                                    triangle43_3.Enabled = True
                                    triangle43_3.Top = triangle43_2.Top
                                    triangle43_3.Left = triangle43_2.Left

                                    triangle43_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next
            Next
            ' In the phase-3 window, row one pairs the lower anchor's h number with chiffre1b. Row
            ' two, when trd3 is set, uses chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim cal3 As New calculseul()
                cal3.Show()

                If operation = 1 Then
                    cal3.chiffre1.Text = chiffre2h
                    cal3.chiffre2.Text = chiffre1b
                    cal3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The operand ordering follows the same rules as the other phases.
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If

                    cal3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If

                    cal3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = ":"
                End If

                ' Row two is filled from chiffre3d whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If

                        cal3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If

                        cal3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        cal3.chiffre5.Text = chiffre4h
                        cal3.chiffre6.Text = chiffre1b
                        cal3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If

                        cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If

                        cal3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = ":"
                    End If


                End If

                ' Rows and the total are blanked and disabled on the same conditions as in the
                ' other windows.
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal3.total.Text = "/"
                    cal3.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same per-row rule, driven by trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    cal3.m1.Text = nombrechiffre & " x"

                    cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any accepted anchor adds one to compteurtriangle, which is shown in compteur. Drops
        ' rejected earlier have already left the sub and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was in range in any phase, so the piece was never snapped and returns to
        ' triangle43_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_3.Top = triangle43_2.Top
            triangle43_3.Left = triangle43_2.Left
        End If
    End Sub


End Class
