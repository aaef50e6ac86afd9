' Handles the release of the triangle22_1 picture on the board in Panel1. It tries to attach the
' piece to an already placed (disabled) triangle, checks the piece's other sides against
' neighbouring pieces, and opens a calculseul form. Each row of that form pairs a touching edge's
' number with one of this piece's own values, chiffre1g, chiffre1d or chiffre1b. Three placements
' are tried in order, each only if the previous one attached nothing: an anchor 30 px to the left,
' an anchor 30 px to the right, then an anchor 53 px below. Edge colours and numbers pass through
' shared fields: a key is set, couleur_triangle() or chiffrage() is called, and couleur or
' chiffred/chiffreg/chiffreh is read afterwards. A colour mismatch at a matched spot, or an
' overlap, sends the piece back to triangle22_2's position and ends the handler; a successful
' attachment increments compteurtriangle.
Imports AxTransPicture.AxTransPicture
Imports System.Media
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle22_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_1.MouseUpEvent

        ' The right button swaps triangle22_1 for triangle22_2. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then
            triangle22_1.Visible = False
            triangle22_2.Visible = True
            triangle22_2.BringToFront()
            Exit Sub

        End If

        ' Button 1 clears _mouseDown. A button code other than 1 or 2 leaves _mouseDown as it is
        ' but still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags are reset on every release so that results from an earlier drop cannot
        ' fill rows or count the piece again. trgN marks that scenario N found its anchor. trdN
        ' and trhN record that scenario's further neighbour matches, which decide whether rows 2
        ' and 3 of the calculation form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' This piece's own edge values, fixed for triangle22_1. chiffre1g is paired with whatever
        ' touches the piece on its left (an anchor or a neighbour), chiffre1d with whatever
        ' touches it on its right, and chiffre1b with whatever lies below it.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 6
        '///triangle du haut , quand on bouge dans les 3 triangle du haut////
        For a = 1 To 61
            ' Candidate anchors are the even-numbered pieces only. b takes the values 2, 4 and 6,
            ' so 61 x 3 = 183 names are built; for example, a = 14 and b = 4 give "triangle14_4".
            ' Odd-numbered names are handled by the overlap check further down.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is looked up by a full pass over Panel1.Controls with a string
                ' comparison, so a name with no matching control simply produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count; this handler disables triangle22_1 itself
                        ' when it attaches, so disabled marks a placed piece. The Top test
                        ' requires the anchor to be more than one triangle1_1 height above socle1.
                        ' For example, with socle1.Top at 500 and a height of 60, only controls
                        ' with Top under 440 qualify. The neighbour scans that follow do not apply
                        ' this limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest of the name, since the length 12 reaches past its end. So
                            ' "triangle14_4" yields the key "coul14_4d". The final letter names
                            ' which edge is asked for: "d" when the other piece lies to the left,
                            ' "g" when it lies to the right and "h" when it lies below, throughout
                            ' this handler.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() takes no arguments. couleur1 is set just before
                            ' the call, and couleur, which this handler never assigns, is tested
                            ' right after it, so the key must be built before each call.
                            couleur_triangle()

                            ' Snap tolerance is ±10 px on both axes around the spot 30 px right of
                            ' the anchor. Example: with the anchor at Top 100, Left 200 and the
                            ' piece released at Top 105, Left 222, the differences are 5 and -8,
                            ' both in range, so the piece snaps to Top 100, Left 230. A release at
                            ' Left 245 gives a difference of 15 and is ignored.
                            If (triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10) And (triangle22_1.Left - (ctrl.Left + 30) <= 10 And triangle22_1.Left - (ctrl.Left + 30) >= -10) Then


                                ' Colour codes 2 and 4 accept this edge. Code 4 is accepted in
                                ' every colour test of the handler, while codes 1, 2 and 3 each go
                                ' with one edge letter: 2 with "d", 3 with "g" and 1 with "h".
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same key before the call, and
                                    ' chiffred, which this handler never assigns, is read right
                                    ' after it; the other edge letters use chiffreg or chiffreh
                                    ' the same way.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the snap spot. The neighbour
                                    ' checks below compare positions with strict equality, so they
                                    ' only work after this snap.
                                    triangle22_1.Top = ctrl.Top
                                    triangle22_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle22_1 as placed; the overlap check
                                    ' later excludes it by name because of this.
                                    triangle22_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece jumps back to triangle22_2's
                                    ' position and the handler stops, so no form opens and the
                                    ' counter is unchanged.
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '///triangle du gauche , quand on bouge dans les 3 triangle du haut////
        If trg1 = 1 Then
            ' The right-hand neighbour is only looked for once an anchor has attached, because its
            ' expected position is measured from the snapped coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' This scan has no height limit against socle1, unlike the anchor
                            ' scan.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match: the neighbour must sit 30 px to the
                                ' right at the same Top. For example, a piece snapped to Left 230,
                                ' Top 100 needs a disabled piece at Left 260, Top 100.
                                If ((triangle22_1.Left + 30) = ctrl2.Left) And (triangle22_1.Top = ctrl2.Top) Then
                                    ' Only a mismatch at that exact spot aborts. If no piece is
                                    ' there, trd1 stays 0 and row 2 of the form is blanked later.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else


                                        ' Unlike the anchor failure, this path also re-enables
                                        ' triangle22_1, undoing the disable done at the snap,
                                        ' before returning it to triangle22_2's position.
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        triangle22_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '///triangle du bas , quand on bouge dans les 3 triangle du haut////
        If trg1 = 1 Then
            ' The lower neighbour scan also runs only after an anchor attached, for the same
            ' reason as the right-hand one.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must be exactly 53 px lower with the same
                                ' Left, for example at Top 153 for a piece snapped at Top 100.
                                If ((triangle22_1.Top + 53) = ctrl3.Top And (triangle22_1.Left = ctrl3.Left)) Then
                                    ' Colours 1 or 4 accept an "h" edge. The number goes into
                                    ' chiffre4h, the operand for the third row of the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else


                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        triangle22_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-numbered names (i = 1, 3, 5). It runs whether or not an
        ' anchor was found. A disabled odd piece at exactly the same Top and Left as triangle22_1
        ' means the spot is taken, so the piece is returned and re-enabled and nothing is counted.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle22_1 is itself one of the scanned odd names (h = 22, i = 1)
                            ' and is disabled after a snap. Without the name test it would match
                            ' its own position and reject the drop.
                            If (triangle22_1.Top = ctrl4.Top And (triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1")) Then


                                triangle22_1.Enabled = True
                                triangle22_1.Top = triangle22_2.Top
                                triangle22_1.Left = triangle22_2.Left
                                triangle22_1.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' A calculation window opens only when this scenario's anchor attached. Show is not modal,
        ' so the handler keeps running and fills the labels after the window appears.
        If trg1 = 1 Then
            Dim testcalcul3 As New calculseul
            testcalcul3.Show()


            ' Row 1 pairs the anchor's number chiffre2d with this piece's chiffre1g. operation
            ' selects the sign: 1 for addition, 2 for subtraction, 3 for multiplication and 4 for
            ' division. Any other value leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                testcalcul3.chiffre1.Text = chiffre2d
                testcalcul3.chiffre2.Text = chiffre1g
                testcalcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first so the difference is not
                ' negative. For example, chiffre2d = 3 against chiffre1g = 5 takes the Else branch
                ' and shows 5 - 3. Equal values also take the Else branch, which gives the same
                ' display.
                If chiffre2d > chiffre1g Then
                    testcalcul3.chiffre1.Text = chiffre2d
                    testcalcul3.chiffre2.Text = chiffre1g
                Else
                    testcalcul3.chiffre1.Text = chiffre1g
                    testcalcul3.chiffre2.Text = chiffre2d
                End If

                testcalcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the Visual Basic generator from the system timer before each
                ' draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with equal chance. The order of the two factors is
                ' therefore a coin toss; for example, Rnd 0.7 gives Int(2.4) = 2, and the piece's
                ' own value goes first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    testcalcul3.chiffre1.Text = chiffre2d
                    testcalcul3.chiffre2.Text = chiffre1g
                Else
                    testcalcul3.chiffre1.Text = chiffre1g
                    testcalcul3.chiffre2.Text = chiffre2d
                End If
                testcalcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    testcalcul3.chiffre1.Text = chiffre2d
                    testcalcul3.chiffre2.Text = chiffre1g

                Else
                    testcalcul3.chiffre1.Text = chiffre1g
                    testcalcul3.chiffre2.Text = chiffre2d
                End If
                testcalcul3.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d under the same operation rules as row 1, with a
            ' fresh random order for multiplication.
            If trd1 = 1 Then

                If operation = 1 Then
                    testcalcul3.chiffre3.Text = chiffre3g
                    testcalcul3.chiffre4.Text = chiffre1d
                    testcalcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        testcalcul3.chiffre3.Text = chiffre3g
                        testcalcul3.chiffre4.Text = chiffre1d
                    Else
                        testcalcul3.chiffre3.Text = chiffre1d
                        testcalcul3.chiffre4.Text = chiffre3g

                    End If
                    testcalcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        testcalcul3.chiffre3.Text = chiffre3g
                        testcalcul3.chiffre4.Text = chiffre1d
                    Else
                        testcalcul3.chiffre3.Text = chiffre1d
                        testcalcul3.chiffre4.Text = chiffre3g
                    End If
                    testcalcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        testcalcul3.chiffre3.Text = chiffre3g
                        testcalcul3.chiffre4.Text = chiffre1d

                    Else
                        testcalcul3.chiffre3.Text = chiffre1d
                        testcalcul3.chiffre4.Text = chiffre3g

                    End If
                    testcalcul3.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b in the same way.
            If trh1 = 1 Then

                If operation = 1 Then
                    testcalcul3.chiffre5.Text = chiffre4h
                    testcalcul3.chiffre6.Text = chiffre1b
                    testcalcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        testcalcul3.chiffre5.Text = chiffre4h
                        testcalcul3.chiffre6.Text = chiffre1b
                    Else

                        testcalcul3.chiffre5.Text = chiffre1b
                        testcalcul3.chiffre6.Text = chiffre4h
                    End If
                    testcalcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        testcalcul3.chiffre5.Text = chiffre4h
                        testcalcul3.chiffre6.Text = chiffre1b
                    Else
                        testcalcul3.chiffre5.Text = chiffre1b
                        testcalcul3.chiffre6.Text = chiffre4h
                    End If
                    testcalcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        testcalcul3.chiffre5.Text = chiffre4h
                        testcalcul3.chiffre6.Text = chiffre1b
                    Else
                        testcalcul3.chiffre5.Text = chiffre1b
                        testcalcul3.chiffre6.Text = chiffre4h

                    End If
                    testcalcul3.signe3.Text = ":"
                End If
            End If

            ' Rows whose edge did not match are shown as "/" and their resultat box is disabled,
            ' so only rows for touching edges stay editable.
            If trd1 = 0 Then
                testcalcul3.chiffre3.Text = "/"
                testcalcul3.chiffre4.Text = "/"
                testcalcul3.resultat2.Text = "/"
                testcalcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                testcalcul3.chiffre5.Text = "/"
                testcalcul3.chiffre6.Text = "/"
                testcalcul3.resultat3.Text = "/"
                testcalcul3.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves row 1
            ' alone. With at least one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                testcalcul3.total.Text = "/"
                testcalcul3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets the prefix nombrechiffre & " x" on
            ' both operands; for example, nombrechiffre 10 gives "10 x". Row 1 always gets it
            ' under this condition, while rows 2 and 3 get it only when their edge matched.
            If chiffremultiple = 1 Then
                testcalcul3.m1.Text = nombrechiffre & " x"
                testcalcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    testcalcul3.m3.Text = nombrechiffre & " x"
                    testcalcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    testcalcul3.m5.Text = nombrechiffre & " x"
                    testcalcul3.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '///triangle du haut , quand on bouge dans les 3 triangle du bas////
        If trg1 = 0 Then
            ' Second scenario, tried only when no left anchor attached: the same 183 even-numbered
            ' names are searched for an anchor to the right of the piece.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The key letter is "g" here because the anchor lies to the
                                ' piece's right.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Tolerance is ±10 px around the spot 30 px left of the anchor. An
                                ' anchor at Left 200, Top 100 accepts a release with Left between
                                ' 160 and 180 and Top between 90 and 110, then snaps the piece to
                                ' Left 170, Top 100.
                                If (triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10) And (triangle22_1.Left - (ctrl.Left - 30) <= 10 And triangle22_1.Left - (ctrl.Left - 30) >= -10) Then


                                    ' Colours 3 or 4 accept a "g" edge; the anchor's number goes
                                    ' into chiffre2g for row 1, paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_1.Top = ctrl.Top
                                        triangle22_1.Left = ctrl.Left - 30
                                        triangle22_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this scenario, and this handler
                                        ' never clears it, so it keeps its value across later
                                        ' releases.
                                        gauche = 1

                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '///triangle du qauche , quand on bouge dans les 3 triangle du bas////
            If trg2 = 1 Then
                ' The left neighbour must then sit exactly 30 px to the left of the snapped piece
                ' and offer a "d" edge of colour 2 or 4. Its number goes into chiffre3d for row 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle22_1.Left - 30) = ctrl2.Left) And (triangle22_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else


                                            ' On a mismatch on the left edge, the snap is undone,
                                            ' the piece is re-enabled and returned, and no form
                                            ' opens.
                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '///triangle du bas , quand on bouge dans les 3 triangle du bas////
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' This is the same exact 53-px-below test as in the first
                                    ' scenario, feeding chiffre4h and trh2.
                                    If ((triangle22_1.Top + 53) = ctrl3.Top And (triangle22_1.Left = ctrl3.Left)) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else


                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for this scenario, after the edge checks and before
            ' any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle22_1.Top = ctrl4.Top And (triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1")) Then


                                    triangle22_1.Enabled = True
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the right-anchored case. The row layout and operation rules are the same as
            ' in the first form; only the operand pairs differ.
            If trg2 = 1 Then
                Dim testcalcul2 As New calculseul
                testcalcul2.Show()


                ' Row 1 here pairs the anchor's chiffre2g with chiffre1d, the piece's value on the
                ' side facing that anchor.
                If operation = 1 Then
                    testcalcul2.chiffre1.Text = chiffre2g
                    testcalcul2.chiffre2.Text = chiffre1d
                    testcalcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        testcalcul2.chiffre1.Text = chiffre2g
                        testcalcul2.chiffre2.Text = chiffre1d
                    Else
                        testcalcul2.chiffre1.Text = chiffre1d
                        testcalcul2.chiffre2.Text = chiffre2g
                    End If
                    testcalcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        testcalcul2.chiffre1.Text = chiffre2g
                        testcalcul2.chiffre2.Text = chiffre1d
                    Else
                        testcalcul2.chiffre1.Text = chiffre1d
                        testcalcul2.chiffre2.Text = chiffre2g
                    End If
                    testcalcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        testcalcul2.chiffre1.Text = chiffre2g
                        testcalcul2.chiffre2.Text = chiffre1d
                    Else
                        testcalcul2.chiffre1.Text = chiffre1d
                        testcalcul2.chiffre2.Text = chiffre2g
                    End If
                    testcalcul2.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        testcalcul2.chiffre3.Text = chiffre3d
                        testcalcul2.chiffre4.Text = chiffre1g
                        testcalcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            testcalcul2.chiffre3.Text = chiffre3d
                            testcalcul2.chiffre4.Text = chiffre1g
                        Else
                            testcalcul2.chiffre3.Text = chiffre1g
                            testcalcul2.chiffre4.Text = chiffre3d
                        End If
                        testcalcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            testcalcul2.chiffre3.Text = chiffre3d
                            testcalcul2.chiffre4.Text = chiffre1g
                        Else
                            testcalcul2.chiffre3.Text = chiffre1g
                            testcalcul2.chiffre4.Text = chiffre3d
                        End If
                        testcalcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            testcalcul2.chiffre3.Text = chiffre3d
                            testcalcul2.chiffre4.Text = chiffre1g
                        Else
                            testcalcul2.chiffre3.Text = chiffre1g
                            testcalcul2.chiffre4.Text = chiffre3d
                        End If
                        testcalcul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again uses chiffre4h against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        testcalcul2.chiffre5.Text = chiffre4h
                        testcalcul2.chiffre6.Text = chiffre1b
                        testcalcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            testcalcul2.chiffre5.Text = chiffre4h
                            testcalcul2.chiffre6.Text = chiffre1b
                        Else
                            testcalcul2.chiffre5.Text = chiffre1b
                            testcalcul2.chiffre6.Text = chiffre4h
                        End If
                        testcalcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            testcalcul2.chiffre5.Text = chiffre4h
                            testcalcul2.chiffre6.Text = chiffre1b
                        Else
                            testcalcul2.chiffre5.Text = chiffre1b
                            testcalcul2.chiffre6.Text = chiffre4h
                        End If
                        testcalcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            testcalcul2.chiffre5.Text = chiffre4h
                            testcalcul2.chiffre6.Text = chiffre1b
                        Else
                            testcalcul2.chiffre5.Text = chiffre1b
                            testcalcul2.chiffre6.Text = chiffre4h
                        End If
                        testcalcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows for edges that did not attach are blanked out, as in the first form.
                If trd2 = 0 Then
                    testcalcul2.chiffre3.Text = "/"
                    testcalcul2.chiffre4.Text = "/"
                    testcalcul2.resultat2.Text = "/"
                    testcalcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    testcalcul2.chiffre5.Text = "/"
                    testcalcul2.chiffre6.Text = "/"
                    testcalcul2.resultat3.Text = "/"
                    testcalcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    testcalcul2.total.Text = "/"
                    testcalcul2.total.Enabled = False
                End If

                ' The same nombrechiffre prefixes as in the first form are added, limited to the
                ' rows that are filled.
                If chiffremultiple = 1 Then
                    testcalcul2.m1.Text = nombrechiffre & " x"
                    testcalcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        testcalcul2.m3.Text = nombrechiffre & " x"
                        testcalcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        testcalcul2.m5.Text = nombrechiffre & " x"
                        testcalcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third scenario, reached only if neither side anchor attached: the piece is matched
        ' against a piece 53 px below it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same socle1 height limit applies to this anchor.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 centres the tolerance on a spot 53 px above the
                                ' anchor. An anchor at Top 300, Left 120 accepts a release with
                                ' Top between 237 and 257 and Left between 110 and 130, and the
                                ' piece then snaps to Top 247, Left 120.
                                If (triangle22_1.Top - ctrl.Top + 53 <= 10 And triangle22_1.Top - ctrl.Top + 53 >= -10) And (triangle22_1.Left - ctrl.Left <= 10 And triangle22_1.Left - ctrl.Left >= -10) Then


                                    ' The anchor below must offer an "h" edge of colour 1 or 4.
                                    ' Its number goes into chiffre2h for row 1, paired with
                                    ' chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' Snapping sets Top 53 px above the anchor, the same
                                        ' offset the neighbour tests use for the piece below.
                                        triangle22_1.Top = ctrl.Top - 53
                                        triangle22_1.Left = ctrl.Left
                                        triangle22_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle22_1.Top = triangle22_2.Top
                                        triangle22_1.Left = triangle22_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '///triangle du qauche , quand on bouge dans les 3 triangle du bas////
            If trg3 = 1 Then
                ' This left-neighbour check has the same form as the one in the second scenario
                ' and stores chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle22_1.Left - 30) = ctrl2.Left) And (triangle22_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else


                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '///triangle du bas , quand on bouge dans les 3 triangle du bas////
            If trg3 = 1 Then
                ' This scan tests for a neighbour exactly 30 px to the right with a "g" edge of
                ' colour 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle22_1.Left + 30) = ctrl3.Left) And (triangle22_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else


                                            triangle22_1.Top = triangle22_2.Top
                                            triangle22_1.Left = triangle22_2.Left
                                            triangle22_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the third scenario, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle22_1.Top = ctrl4.Top And (triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1")) Then


                                    triangle22_1.Enabled = True
                                    triangle22_1.Top = triangle22_2.Top
                                    triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the anchor-below case: row 1 pairs chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim testcalcul1 As New calculseul
                testcalcul1.Show()


                If operation = 1 Then
                    testcalcul1.chiffre1.Text = chiffre2h
                    testcalcul1.chiffre2.Text = chiffre1b
                    testcalcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        testcalcul1.chiffre1.Text = chiffre2h
                        testcalcul1.chiffre2.Text = chiffre1b
                    Else
                        testcalcul1.chiffre1.Text = chiffre1b
                        testcalcul1.chiffre2.Text = chiffre2h
                    End If
                    testcalcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        testcalcul1.chiffre1.Text = chiffre2h
                        testcalcul1.chiffre2.Text = chiffre1b
                    Else
                        testcalcul1.chiffre1.Text = chiffre1b
                        testcalcul1.chiffre2.Text = chiffre2h
                    End If
                    testcalcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        testcalcul1.chiffre1.Text = chiffre2h
                        testcalcul1.chiffre2.Text = chiffre1b
                    Else
                        testcalcul1.chiffre1.Text = chiffre1b
                        testcalcul1.chiffre2.Text = chiffre2h
                    End If
                    testcalcul1.signe1.Text = ":"
                End If

                ' Row 2 is filled from chiffre3d against chiffre1g when trd3 is 1.
                If trd3 = 1 Then

                    If operation = 1 Then
                        testcalcul1.chiffre3.Text = chiffre3d
                        testcalcul1.chiffre4.Text = chiffre1g
                        testcalcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            testcalcul1.chiffre3.Text = chiffre3d
                            testcalcul1.chiffre4.Text = chiffre1g
                        Else
                            testcalcul1.chiffre3.Text = chiffre1g
                            testcalcul1.chiffre4.Text = chiffre3d
                        End If
                        testcalcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            testcalcul1.chiffre3.Text = chiffre3d
                            testcalcul1.chiffre4.Text = chiffre1g
                        Else
                            testcalcul1.chiffre3.Text = chiffre1g
                            testcalcul1.chiffre4.Text = chiffre3d

                        End If
                        testcalcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            testcalcul1.chiffre3.Text = chiffre3d
                            testcalcul1.chiffre4.Text = chiffre1g
                        Else
                            testcalcul1.chiffre3.Text = chiffre1g
                            testcalcul1.chiffre4.Text = chiffre3d

                        End If
                        testcalcul1.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        testcalcul1.chiffre5.Text = chiffre4h
                        testcalcul1.chiffre6.Text = chiffre1b
                        testcalcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            testcalcul1.chiffre5.Text = chiffre4h
                            testcalcul1.chiffre6.Text = chiffre1b
                        Else
                            testcalcul1.chiffre5.Text = chiffre1b
                            testcalcul1.chiffre6.Text = chiffre4h
                        End If
                        testcalcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            testcalcul1.chiffre5.Text = chiffre4h
                            testcalcul1.chiffre6.Text = chiffre1b
                        Else
                            testcalcul1.chiffre5.Text = chiffre1b
                            testcalcul1.chiffre6.Text = chiffre4h

                        End If
                        testcalcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            testcalcul1.chiffre5.Text = chiffre4h
                            testcalcul1.chiffre6.Text = chiffre1b
                        Else
                            testcalcul1.chiffre5.Text = chiffre1b
                            testcalcul1.chiffre6.Text = chiffre4h
                        End If
                        testcalcul1.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matched edge are blanked as before, and the total is disabled
                ' only when both extra rows are blank.
                If trd3 = 0 Then
                    testcalcul1.chiffre3.Text = "/"
                    testcalcul1.chiffre4.Text = "/"
                    testcalcul1.resultat2.Text = "/"
                    testcalcul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    testcalcul1.chiffre5.Text = "/"
                    testcalcul1.chiffre6.Text = "/"
                    testcalcul1.resultat3.Text = "/"
                    testcalcul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    testcalcul1.total.Text = "/"
                    testcalcul1.total.Enabled = False
                End If

                ' The nombrechiffre prefixes are added to the filled rows only.
                If chiffremultiple = 1 Then
                    testcalcul1.m1.Text = nombrechiffre & " x"
                    testcalcul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        testcalcul1.m3.Text = nombrechiffre & " x"
                        testcalcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        testcalcul1.m5.Text = nombrechiffre & " x"
                        testcalcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows by one for each release that attached in any scenario, including
        ' releases that found no further neighbours. Releases rejected for colour or overlap have
        ' already left through Exit Sub. compteur.Text receives the number converted to text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' When no scenario found an anchor, the piece returns to triangle22_2's position and no
        ' form is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_1.Top = triangle22_2.Top
            triangle22_1.Left = triangle22_2.Left
        End If


    End Sub

End Class
