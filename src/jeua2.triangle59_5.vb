' Handles releasing the triangle59_5 piece on Panel1: it tries to snap the piece against an
' already placed even-suffixed triangle, checks the colour code of each touching edge, and then
' opens a calculseul form that pairs this piece's three edge numbers with the numbers read from
' its neighbours. Three placements are tried in a fixed order: matched piece on its left (trg1),
' on its right (trg2), then below it (trg3), each later one only when no earlier flag was set.
' Colour and number lookups go through couleur_triangle and chiffrage, which share state with this
' handler through the fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A colour
' mismatch, or landing exactly on a placed odd-suffixed piece, sends the piece back to
' triangle59_2's position and ends the handler. A successful placement increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right one; any other value skips both
    ''' branches below and still runs every placement check, with _mouseDown left unchanged.
    ''' </summary>
    Private Sub triangle59_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_5.MouseUpEvent

        ' The right button swaps this piece for triangle59_6 and brings that one to the front. The
        ' placement checks below do not run on triangle59_5.
        If e.button = 2 Then

            triangle59_5.Visible = False
            triangle59_6.Visible = True
            triangle59_6.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then

            ' Only the left button clears _mouseDown. The checks below read triangle59_5.Top and
            ' Left as they stand at the moment of release.
            _mouseDown = False
        End If

        ' The flags are class fields, not locals, so values from an earlier drop would survive
        ' into this one. Each must start at 0 because later branches test trg1 and trg2 to decide
        ' whether to try the next placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers for its left (g), right (d) and bottom (b) edges. Each becomes
        ' the second operand when paired with the facing edge of a neighbour, e.g. chiffre1g meets
        ' the left neighbour's right-edge value chiffre2d.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        ' The outer loops build every even-suffixed name from triangle1_2 to triangle61_6 (61 × 3
        ' = 183 names). The inner For Each finds the control of that name, so every name costs a
        ' full pass over Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For a = 12 and b = 4 this builds "triangle12_4"; CStr keeps the numbers free of
                ' the leading space that Str would add.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls, which this handler treats as already placed
                        ' pieces, are candidates. They must also sit higher than one triangle1_1
                        ' height above socle1's top edge.
                        If ctrl.Enabled = False _
                            And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 letters of "triangle", and a length
                            ' of 12 is more than the remaining suffix ever needs. "triangle12_4"
                            ' thus yields "coul12_4d", the key for that piece's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap tolerance is ±10 on both axes around the spot 30 to the right
                            ' of the candidate. With a candidate at Top 200, Left 100, a drop at
                            ' Top 205, Left 137 gives differences 5 and 7 and snaps. A drop at
                            ' Left 141 gives 11 and is ignored.
                            If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 _
                                And triangle59_5.Left - (ctrl.Left + 30) <= 10 And triangle59_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For a right-edge key only couleur 3 or 4 is accepted. Any other
                                ' value rejects the whole drop, even if another candidate in the
                                ' scan would have matched.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage is given the same key just used for the colour, so
                                    ' the number read back in chiffred belongs to the same edge.
                                    chiffrage()

                                    ' chiffred is overwritten on every chiffrage call, so it is
                                    ' copied at once into chiffre2d before the next lookup in this
                                    ' handler replaces it.
                                    chiffre2d = chiffred

                                    ' Snapping puts the piece exactly 30 to the right of the
                                    ' candidate at the same Top. The neighbour scans below need
                                    ' that, because they compare positions with exact equality.
                                    triangle59_5.Top = ctrl.Top
                                    triangle59_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans test on other pieces. That is why the overlap scan
                                    ' later excludes triangle59_5 by name.
                                    triangle59_5.Enabled = False

                                    ' The scan does not stop here, so a later candidate that also
                                    ' falls inside the tolerance can still move the piece again or
                                    ' reject it.
                                    trg1 = 1

                                Else : triangle59_5.Top = triangle59_2.Top
                                    ' The piece goes back to triangle59_2's position. It was never
                                    ' disabled on this path, so it can still be dragged again.
                                    triangle59_5.Left = triangle59_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' The second scan looks for a placed piece whose left edge touches this piece's right
        ' edge, exactly 30 pixels further right at the same Top. No tolerance is needed because
        ' the piece was just snapped.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The key ends in "g" because it is the neighbour's left edge that
                                ' faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' After snapping to Left 130 and Top 200, only a disabled control
                                ' at exactly Left 160 and Top 200 counts as the right neighbour.
                                If triangle59_5.Left + 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then

                                    ' Left-edge keys accept couleur 2 or 4, so code 4 passes on
                                    ' every side checked in this handler.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffreg is copied into chiffre3g right after chiffrage,
                                        ' which fills the second row of the form when trd1 is 1.
                                        chiffre3g = chiffreg

                                        ' trd1 only enables the second row of the form. A missing
                                        ' right neighbour is allowed, and that row then shows "/".
                                        trd1 = 1

                                    Else : triangle59_5.Top = triangle59_2.Top
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled along with being moved home. Otherwise it
                                        ' would stay locked in its home position.
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' The third scan looks for a placed piece directly below, at the same Left and exactly 53
        ' pixels lower, whose top edge meets this piece's bottom edge.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' With the piece snapped to Top 200 and Left 130, the piece below
                                ' must be at exactly Top 253 and Left 130.
                                If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then

                                    ' A top-edge key accepts any couleur from 1 to 4. Only a value
                                    ' outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffreh is copied into chiffre4h, the number paired
                                        ' with chiffre1b in the form's third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else : triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' This overlap scan walks the odd-suffixed names triangle1_1 to triangle61_5 and runs
        ' whether or not a snap happened. A placed odd piece with exactly the same Top and Left
        ' means the spot is taken.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle59_5 is itself odd-suffixed and may already be disabled at
                            ' this spot, so its own name must be excluded. Without that, every
                            ' successful snap would be rejected.
                            If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then

                                ' The piece is returned home and left enabled, and the handler
                                ' ends before any form opens or the counter changes.
                                triangle59_5.Enabled = True
                                triangle59_5.Top = triangle59_2.Top
                                triangle59_5.Left = triangle59_2.Left
                                triangle59_5.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Opens the calculation form only when the left-neighbour placement succeeded. Row 1
        ' always pairs chiffre2d with chiffre1g, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then ' colonnes de gauche

            Dim calculseul As New calculseul
            ' A new calculseul is created on every successful drop. Show returns at once without
            ' waiting, so the fields below are filled while the form is already visible.
            calculseul.Show()

            ' operation selects the sign written into signe1: 1 gives "+", 2 gives "-", 3 gives
            ' "x", 4 gives ":". Any other value leaves row 1's numbers and sign as the form sets
            ' them by default.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. With chiffre2d = 5 the row reads 5
                ' - 3. With chiffre2d = 2 or 3 the Else branch gives 3 - 2 or 3 - 3.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If

                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize seeds Rnd from the system timer before the order of the two factors is
                ' chosen.
                Randomize()

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. For example, Rnd =
                ' 0.73 gives Int(2.46) = 2, which puts chiffre1g first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction. Only the order is
                ' chosen here; nothing checks that the two numbers divide evenly.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If

                calculseul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's left-edge number chiffre3g with this piece's
            ' right-edge number chiffre1d, using the same four operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If

                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If

                    calculseul.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the lower neighbour's number chiffre4h with this piece's bottom number
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b

                    Else

                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h

                    End If

                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b

                    Else

                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h

                    End If

                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b

                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If

                    calculseul.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both operands. Its result box is disabled, so
            ' only rows that exist can be answered.
            If trd1 = 0 Then

                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False

            End If

            ' total is disabled only when rows 2 and 3 are both absent, which leaves row 1 as the
            ' whole exercise.
            If trd1 = 0 And trh1 = 0 Then

                calculseul.total.Text = "/"
                calculseul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its label pair (m1/m2, m3/m4, m5/m6). Labels of absent rows are left as they are.
            If chiffremultiple = 1 Then

                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' The second placement is tried only when no left neighbour was snapped to. It mirrors the
        ' first one with this piece sitting to the left of the matched piece.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False _
                                And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The target is now 30 to the left of the candidate. For a
                                ' candidate at Left 100, any drop between Left 60 and 80 (with Top
                                ' within ±10) snaps to Left 70.
                                If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 _
                                    And triangle59_5.Left - (ctrl.Left - 30) <= 10 And triangle59_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The candidate's left edge faces this piece, so the "g" key
                                    ' and the left-edge colour rule (2 or 4) apply.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre2g becomes row 1's first operand, paired with
                                        ' this piece's right-edge number chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle59_5.Top = ctrl.Top
                                        triangle59_5.Left = ctrl.Left - 30
                                        triangle59_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here and is not cleared at the top of
                                        ' the handler, so it stays at 1 after later drops unless
                                        ' code elsewhere resets it.
                                        gauche = 1

                                    Else : triangle59_5.Top = triangle59_2.Top

                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The other side is now the left. A placed piece exactly 30 to the left at the same
            ' Top has its right edge ("d" key, couleur 3 or 4) facing this piece.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' chiffre3d feeds row 2, where it is paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else : triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The check below the piece is the same as in the first placement: exactly 53 lower at
            ' the same Left, and any colour from 1 to 4.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else : triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            ' The overlap check is repeated after this placement, because the snap may have landed
            ' the piece exactly on a placed odd-suffixed piece.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then

                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next

            Next

            'affichage des calculs

            If trg2 = 1 Then ' colonnes de gauche

                ' The form for this placement uses the mirrored pairings. Row 1 is chiffre2g with
                ' chiffre1d, row 2 is chiffre3d with chiffre1g, and row 3 is chiffre4h with
                ' chiffre1b.
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For subtraction and division the larger value goes first; on a tie the Else
                    ' branch puts chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d

                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d

                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 exists only if a left neighbour was found, the opposite side from row 2 in
                ' the first placement.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If

                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If

                        calculseul.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If

                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' The same "/" placeholders and disabled result boxes as in the first form mark
                ' absent rows.
                If trd2 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' cherche un triangle au centre

        If trg1 = 0 And trg2 = 0 Then


            ' The third placement runs only if neither side placement happened. It tries to put
            ' this piece directly above a placed even-suffixed piece, so that piece's top edge
            ' ("h" key) meets this piece's bottom.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False _
                                And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Adding 53 measures the distance from the spot one row above the
                                ' candidate. With a candidate at Top 200 and Left 100, a drop at
                                ' Top 150 and Left 95 gives differences 3 and -5 and snaps to Top
                                ' 147, Left 100.
                                If triangle59_5.Top - ctrl.Top + 53 <= 10 And triangle59_5.Top - ctrl.Top + 53 >= -10 _
                                    And triangle59_5.Left - ctrl.Left <= 10 And triangle59_5.Left - ctrl.Left >= -10 Then

                                    ' Any couleur from 1 to 4 is accepted for a top edge, so this
                                    ' placement is rejected only by an out-of-range code.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre2h becomes row 1's first operand, paired with
                                        ' this piece's bottom number chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle59_5.Top = ctrl.Top - 53
                                        triangle59_5.Left = ctrl.Left
                                        triangle59_5.Enabled = False

                                        trg3 = 1

                                    Else : triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' After snapping above the candidate, a placed piece exactly 30 to the left at the
            ' same Top is matched on its right edge ("d", couleur 3 or 4).
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else : triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' A piece exactly 30 to the right is matched on its left edge ("g", couleur 2 or 4).
            ' This scan sets the same trd3 flag as the left-side scan above.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle59_5.Left + 30 = ctrl3.Left And triangle59_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else : triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next

                Next

            End If

            ' The overlap check is repeated for the centre placement, with the same exclusion of
            ' triangle59_5's own name.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then

                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next

            Next

            'affichage des calculs

            If trg3 = 1 Then

                ' Row 1 of this form pairs the lower piece's top-edge number chiffre2h with
                ' chiffre1b.
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else

                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h

                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else

                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b

                    Else

                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h

                    End If

                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 is filled when trd3 is 1, using chiffre3d and chiffre1g under the same
                ' operation rules as the other rows.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If

                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If

                        calculseul.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If

                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else

                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h

                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' The same "/" placeholders apply to absent rows of the centre placement.
                If trd3 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False

                End If

                ' The multiple labels follow the same rule as in the first two forms: m1/m2
                ' always, and the other pairs only for rows that are present.
                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If

        End If

        ' The counter goes up once per successful drop, whichever of the three placements
        ' succeeded, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No placement matched, so the piece goes back to triangle59_2's position. It was
            ' never disabled on this path and stays draggable.
            triangle59_5.Top = triangle59_2.Top
            triangle59_5.Left = triangle59_2.Left

        End If


    End Sub
End Class
