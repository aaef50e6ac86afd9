' Handles a mouse release on the triangle13_1 piece in Panel1 and tries to lock it against pieces
' already placed there. It tries three anchors in turn. First it checks for a piece just to its
' left, then for one just to its right, then for one 53 pixels below. Each anchor is found within
' a 10-pixel tolerance, the piece snaps to it, and exact-position scans then look for neighbours
' on its other sides. Every edge test follows the same order through form-level variables: set
' couleur1, call couleur_triangle, read couleur; then set chiffre, call chiffrage, and read
' chiffred, chiffreg or chiffreh. When an anchor matches, a new calculseul form shows one exercise
' row per touching edge, pairing the neighbour's number with this piece's fixed number for that
' side; a code mismatch or an overlap returns the piece to triangle13_2's position and ends the
' handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'CODE TRIANGLE 17/ 1er TRIANGLE/ 1er PETIT TRIANGLE HAUT GAUCHE
    Private Sub triangle13_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_1.MouseUpEvent
        ' The mouse codes are 1 for the left button and 2 for the right. A right click hides this
        ' piece and brings triangle13_2 to the front. The handler leaves here, so the placement
        ' checks below do not run.
        If e.button = 2 Then
            triangle13_1.Visible = False
            triangle13_2.Visible = True
            triangle13_2.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown. A button code other than 1 or 2 skips this line
        ' but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are reset on every release so the display, counter and reset at the end only
        ' see this drop. The suffix 1, 2 or 3 names the attempt. trg marks that the attempt's
        ' anchor matched, and trd and trh are set by the neighbour checks that follow it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers for its g, d and b sides. Each exercise row pairs one
        ' of them with the number of the neighbour edge touching that side. For example, when the
        ' piece snaps to the right of another piece, that piece's d number is paired with
        ' chiffre1g = 4.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 7

        ' Attempt 1 scans the names triangle1_2 to triangle61_6, using even suffixes only. Only
        ' disabled controls are taken as already placed, which matches how this handler disables
        ' triangle13_1 when it snaps.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 5 and b = 2 build the name "triangle5_2".
                triangle = "triangle" & a & "_" & b

                ' Each name is looked up by walking every control in Panel1, so the scan makes 61
                ' × 3 passes over the panel. It does not stop at the first match, so later
                ' controls in range are tested too.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' PLACES DECOUVERTES TRIANGLE DROIT ON REQUETE CHIFFRE TRIANGLE GAUCHE
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the suffix; the length 12 only caps how much is taken. For example,
                            ' "triangle5_2" gives "coul5_2d". The code sets couleur1, calls
                            ' couleur_triangle, and reads couleur right after the call.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            Call couleur_triangle()

                            ' The drop counts as beside ctrl when both offsets from the slot 30
                            ' pixels to its right are within ±10. Example: ctrl at Left 100, Top
                            ' 200 and a release at Left 133, Top 205 give 133 − 130 = 3 and 205 −
                            ' 200 = 5, so the piece snaps to Left 130, Top 200.
                            If (triangle13_1.Top - ctrl.Top <= 10) And (triangle13_1.Top - ctrl.Top >= -10) And (triangle13_1.Left - (ctrl.Left + 30) <= 10) And (triangle13_1.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 is accepted for the anchor's d side. Any
                                ' other value sends the piece back at once and ends the handler,
                                ' before any neighbour check, display or counter update.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffre is set to the same suffixed name before chiffrage is
                                    ' called, and chiffred is read after it. The value is kept as
                                    ' chiffre2d, the operand paired with chiffre1g in the first
                                    ' row.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour checks
                                    ' below compare positions with plain equality. Without it, a
                                    ' few pixels of drift would make every neighbour test fail.
                                    triangle13_1.Top = ctrl.Top
                                    triangle13_1.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed. Because triangle13_1
                                    ' is itself a disabled piece with an odd suffix after this,
                                    ' the overlap scan further down has to exclude it by name.
                                    triangle13_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a code mismatch the piece goes to triangle13_2's position
                                    ' and the release ends. No flag is set and the counter is left
                                    ' unchanged.
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'SECOND TRIANGLE
        If trg1 = 1 Then
            ' The second check runs only after a snap. It looks for a disabled piece exactly 30
            ' pixels to the right at the same Top; that piece's g side touches this piece's d
            ' side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The same suffix extraction is used with "g"; for example,
                                ' "triangle6_4" gives "coul6_4g".
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                Call couleur_triangle()

                                If triangle13_1.Left + 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                    ' The g side accepts couleur 3 or 4. On a mismatch the piece
                                    ' is also re-enabled, undoing the disable from the snap,
                                    ' before it is sent back.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is paired with chiffre1d = 9 in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'TRIANGLE 3
        If trg1 = 1 Then
            ' The third check looks for a disabled piece at the same Left and exactly 53 pixels
            ' lower, whose h side meets this piece's b side. The accepted codes are 2 or 4, and a
            ' mismatch undoes the snap the same way as above.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                Call couleur_triangle()

                                If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is paired with chiffre1b = 7 in the third
                                        ' exercise row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'TRIANGLE 4
        For h = 1 To 61
            ' This overlap scan covers the odd suffixes 1, 3 and 5. If any other disabled piece
            ' already sits at exactly this piece's position, the drop is undone. The scan runs
            ' even when no anchor matched.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle13_1 itself, because after a snap it
                            ' is disabled and at its own position, so it would always match
                            ' itself.
                            If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                triangle13_1.Enabled = True
                                triangle13_1.Top = triangle13_2.Top
                                triangle13_1.Left = triangle13_2.Left
                                triangle13_1.Enabled = True
                                ' Leaving here skips the calculation form, the counter and the
                                ' final reset, even if trg1 and the neighbour flags are already 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'AFFICHAGE
        If trg1 = 1 Then
            ' Each successful anchoring opens a new calculseul form. Its rows are filled from the
            ' flags and numbers gathered above, and Timer2 and valide are set alongside.
            Dim nouveaufichecalcul As calculseul = New calculseul
            Call nouveaufichecalcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' CHIFFRE ET SIGNES TRIANGLE GAUCHE
            If operation = 1 Then
                ' operation 1 is addition. The anchor's number is written first and this piece's
                ' number second.
                nouveaufichecalcul.chiffre1.Text = chiffre2d
                nouveaufichecalcul.chiffre2.Text = chiffre1g
                nouveaufichecalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first so the written difference is not
                ' negative. With chiffre2d = 3 and chiffre1g = 4 the row reads 4 − 3. Equal values
                ' take the Else branch.
                If chiffre2d > chiffre1g Then
                    nouveaufichecalcul.chiffre1.Text = chiffre2d
                    nouveaufichecalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaufichecalcul.chiffre1.Text = chiffre1g
                    nouveaufichecalcul.chiffre2.Text = chiffre2d
                End If
                nouveaufichecalcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) yields 1 or 2, and that picks which operand of the product is
                ' written first.
                Call Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nouveaufichecalcul.chiffre1.Text = chiffre2d
                    nouveaufichecalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaufichecalcul.chiffre1.Text = chiffre1g
                    nouveaufichecalcul.chiffre2.Text = chiffre2d
                End If
                nouveaufichecalcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    nouveaufichecalcul.chiffre1.Text = chiffre2d
                    nouveaufichecalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaufichecalcul.chiffre1.Text = chiffre1g
                    nouveaufichecalcul.chiffre2.Text = chiffre2d
                End If
                nouveaufichecalcul.signe1.Text = ":"
            End If

            'CHIFFRE ET SIGNES TRIANGLE DROIT
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's chiffre3g with chiffre1d, following
                ' the same operation rules as the first row.
                If operation = 1 Then
                    nouveaufichecalcul.chiffre3.Text = chiffre3g
                    nouveaufichecalcul.chiffre4.Text = chiffre1d
                    nouveaufichecalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveaufichecalcul.chiffre3.Text = chiffre3g
                        nouveaufichecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre3.Text = chiffre1d
                        nouveaufichecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaufichecalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaufichecalcul.chiffre3.Text = chiffre3g
                        nouveaufichecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre3.Text = chiffre1d
                        nouveaufichecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaufichecalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveaufichecalcul.chiffre3.Text = chiffre3g
                        nouveaufichecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre3.Text = chiffre1d
                        nouveaufichecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaufichecalcul.signe2.Text = ":"
                End If
            End If

            'CHIFFRE ET SIGNE TRIANGLE BAS
            If trh1 = 1 Then
                ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, again under
                ' the same rules.
                If operation = 1 Then
                    nouveaufichecalcul.chiffre5.Text = chiffre4h
                    nouveaufichecalcul.chiffre6.Text = chiffre1b
                    nouveaufichecalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouveaufichecalcul.chiffre5.Text = chiffre4h
                        nouveaufichecalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre5.Text = chiffre1b
                        nouveaufichecalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaufichecalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaufichecalcul.chiffre5.Text = chiffre4h
                        nouveaufichecalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre5.Text = chiffre1b
                        nouveaufichecalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaufichecalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouveaufichecalcul.chiffre5.Text = chiffre4h
                        nouveaufichecalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre5.Text = chiffre1b
                        nouveaufichecalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaufichecalcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and its answer field,
            ' and that answer field is disabled.
            If trd1 = 0 Then
                nouveaufichecalcul.chiffre3.Text = "/"
                nouveaufichecalcul.chiffre4.Text = "/"
                nouveaufichecalcul.resultat2.Text = "/"
                nouveaufichecalcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                nouveaufichecalcul.chiffre5.Text = "/"
                nouveaufichecalcul.chiffre6.Text = "/"
                nouveaufichecalcul.resultat3.Text = "/"
                nouveaufichecalcul.resultat3.Enabled = False
            End If

            ' The total field is disabled only when the first row stands alone, that is, when
            ' neither neighbour matched.
            If trd1 = 0 And trh1 = 0 Then
                nouveaufichecalcul.total.Text = "/"
                nouveaufichecalcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Labels of rows shown as "/" are left as they are.
            If chiffremultiple = 1 Then
                nouveaufichecalcul.m1.Text = nombrechiffre & " x"
                nouveaufichecalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveaufichecalcul.m3.Text = nombrechiffre & " x"
                    nouveaufichecalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveaufichecalcul.m5.Text = nombrechiffre & " x"
                    nouveaufichecalcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'CODE TRIANGLE 17/ 1er TRIANGLE/ 2ème PETIT TRIANGLE HAUT DROIT
        If trg1 = 0 Then
            ' Attempt 2 runs only if attempt 1 did not snap. It looks for an anchor with the piece
            ' dropped 30 pixels to its left, so the anchor's g side meets this piece's d side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' PLACES DECOUVERTES TRIANGLE GAUCHE ON REQUETE CHIFFRE TRIANGLE GAUCHE
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is read here, whereas attempt 1 read the d
                                ' side.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                Call couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 and a release at Left 64, Top
                                ' 195 give 64 − 70 = −6 and 195 − 200 = −5, both within ±10, so
                                ' the piece snaps to Left 70, Top 200.
                                If (triangle13_1.Top - ctrl.Top <= 10) And (triangle13_1.Top - ctrl.Top >= -10) And (triangle13_1.Left - (ctrl.Left - 30) <= 10) And (triangle13_1.Left - (ctrl.Left - 30) >= -10) Then

                                    ' couleur 3 or 4 is accepted for a g side, the same codes the
                                    ' g check of attempt 1 uses.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is paired with chiffre1d = 9 in the first
                                        ' exercise row of this attempt.
                                        chiffre2g = chiffreg
                                        triangle13_1.Top = ctrl.Top
                                        triangle13_1.Left = ctrl.Left - 30
                                        triangle13_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'SECOND TRIANGLE
            If trg2 = 1 Then
                ' This check looks for a neighbour exactly 30 pixels to the left at the same Top.
                ' Its d side needs couleur 1 or 4, and its number becomes chiffre3d, paired with
                ' chiffre1g = 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()

                                    If (triangle13_1.Left - 30) = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE 3
            If trg2 = 1 Then
                ' The below-neighbour check is the same as attempt 1's but sets trh2. The h side
                ' needs couleur 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    Call couleur_triangle()

                                    If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE 4
            For h = 1 To 61
                ' This overlap scan is the same as in attempt 1. triangle13_1 is excluded by name
                ' because the snap disabled it.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'AFFICHAGE
            If trg2 = 1 Then
                ' Row 1 of this form pairs chiffre2g with chiffre1d, and row 2 pairs chiffre3d
                ' with chiffre1g, reversing the sides used in attempt 1.
                Dim nouveaufichecalcul As calculseul = New calculseul
                Call nouveaufichecalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' CHIFFRE ET SIGNES TRIANGLE GAUCHE
                If operation = 1 Then
                    nouveaufichecalcul.chiffre1.Text = chiffre2g
                    nouveaufichecalcul.chiffre2.Text = chiffre1d
                    nouveaufichecalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 5 against chiffre1d = 9 fails the test, so the row
                    ' reads 9 − 5.
                    If chiffre2g > chiffre1d Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2g
                        nouveaufichecalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1d
                        nouveaufichecalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaufichecalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2g
                        nouveaufichecalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1d
                        nouveaufichecalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaufichecalcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2g
                        nouveaufichecalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1d
                        nouveaufichecalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaufichecalcul.signe1.Text = ":"
                End If


                'CHIFFRE ET SIGNES TRIANGLE DROIT
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveaufichecalcul.chiffre3.Text = chiffre3d
                        nouveaufichecalcul.chiffre4.Text = chiffre1g
                        nouveaufichecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' As before, mul is 1 or 2 and decides at random which operand is written
                        ' first.
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = ":"
                    End If
                End If

                'CHIFFRE ET SIGNE TRIANGLE BAS
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveaufichecalcul.chiffre5.Text = chiffre4h
                        nouveaufichecalcul.chiffre6.Text = chiffre1b
                        nouveaufichecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match are shown as "/" exactly as in attempt 1.
                If trd2 = 0 Then
                    nouveaufichecalcul.chiffre3.Text = "/"
                    nouveaufichecalcul.chiffre4.Text = "/"
                    nouveaufichecalcul.resultat2.Text = "/"
                    nouveaufichecalcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    nouveaufichecalcul.chiffre5.Text = "/"
                    nouveaufichecalcul.chiffre6.Text = "/"
                    nouveaufichecalcul.resultat3.Text = "/"
                    nouveaufichecalcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    nouveaufichecalcul.total.Text = "/"
                    nouveaufichecalcul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is again applied only to rows whose flag is 1.
                If chiffremultiple = 1 Then
                    nouveaufichecalcul.m1.Text = nombrechiffre & " x"
                    nouveaufichecalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveaufichecalcul.m3.Text = nombrechiffre & " x"
                        nouveaufichecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveaufichecalcul.m5.Text = nombrechiffre & " x"
                        nouveaufichecalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        'CODE TRIANGLE 17/ 1er TRIANGLE/ 3ème PETIT TRIANGLE bas

        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither side anchor matched. It looks for an anchor below
            ' the drop, so the anchor's h side meets this piece's b side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' PLACES DECOUVERTES TRIANGLE HAUT ON REQUETE CHIFFRE TRIANGLE BAS
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side is read here, the same side the
                                ' below-neighbour checks read.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                Call couleur_triangle()

                                ' triangle13_1.Top − ctrl.Top + 53 is the offset from the slot 53
                                ' pixels above ctrl. Example: ctrl at Top 253, Left 100 and a
                                ' release at Top 195, Left 104 give −5 and 4, so the piece snaps
                                ' to Top 200, Left 100.
                                If (triangle13_1.Top - ctrl.Top + 53 <= 10) And (triangle13_1.Top - ctrl.Top + 53 >= -10) And (triangle13_1.Left - ctrl.Left <= 10) And (triangle13_1.Left - ctrl.Left >= -10) Then
                                    ' The h side accepts couleur 2 or 4. The anchor's number
                                    ' becomes chiffre2h, paired with chiffre1b = 7.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle13_1.Top = ctrl.Top - 53
                                        triangle13_1.Left = ctrl.Left
                                        triangle13_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'SECOND TRIANGLE
            If trg3 = 1 Then
                ' This check looks for a left neighbour exactly 30 pixels away at the same Top.
                ' Its d side needs couleur 1 or 4, and a match sets chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()

                                    If (triangle13_1.Left - 30) = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE 3
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    Call couleur_triangle()

                                    ' This check looks for a right neighbour exactly 30 pixels
                                    ' away at the same Top, and its g side is tested for couleur 3
                                    ' or 4.
                                    If (triangle13_1.Left + 30) = ctrl3.Left And triangle13_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'TRIANGLE 4
            For h = 1 To 61
                ' This is the same overlap scan again; the piece is sent back if another disabled
                ' piece already holds this spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'AFFICHAGE
            If trg3 = 1 Then
                Dim nouveaufichecalcul As calculseul = New calculseul
                Call nouveaufichecalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' CHIFFRE ET SIGNES TRIANGLE GAUCHE
                If operation = 1 Then
                    ' Row 1 here pairs the lower anchor's chiffre2h with chiffre1b.
                    nouveaufichecalcul.chiffre1.Text = chiffre2h
                    nouveaufichecalcul.chiffre2.Text = chiffre1b
                    nouveaufichecalcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2h
                        nouveaufichecalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1b
                        nouveaufichecalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaufichecalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2h
                        nouveaufichecalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1b
                        nouveaufichecalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaufichecalcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouveaufichecalcul.chiffre1.Text = chiffre2h
                        nouveaufichecalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaufichecalcul.chiffre1.Text = chiffre1b
                        nouveaufichecalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaufichecalcul.signe1.Text = ":"
                End If

                'CHIFFRE ET SIGNES TRIANGLE DROIT
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                        nouveaufichecalcul.chiffre3.Text = chiffre3d
                        nouveaufichecalcul.chiffre4.Text = chiffre1g
                        nouveaufichecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaufichecalcul.chiffre3.Text = chiffre3d
                            nouveaufichecalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaufichecalcul.chiffre3.Text = chiffre1g
                            nouveaufichecalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaufichecalcul.signe2.Text = ":"
                    End If
                End If

                'CHIFFRE ET SIGNE TRIANGLE BAS
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveaufichecalcul.chiffre5.Text = chiffre4h
                        nouveaufichecalcul.chiffre6.Text = chiffre1b
                        nouveaufichecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaufichecalcul.chiffre5.Text = chiffre4h
                            nouveaufichecalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaufichecalcul.chiffre5.Text = chiffre1b
                            nouveaufichecalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaufichecalcul.signe3.Text = ":"
                    End If
                End If


                ' As in the other attempts, the "/" rows and the total are driven by the flags of
                ' this attempt only.
                If trd3 = 0 Then
                    nouveaufichecalcul.chiffre3.Text = "/"
                    nouveaufichecalcul.chiffre4.Text = "/"
                    nouveaufichecalcul.resultat2.Text = "/"
                    nouveaufichecalcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    nouveaufichecalcul.chiffre5.Text = "/"
                    nouveaufichecalcul.chiffre6.Text = "/"
                    nouveaufichecalcul.resultat3.Text = "/"
                    nouveaufichecalcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    nouveaufichecalcul.total.Text = "/"
                    nouveaufichecalcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    nouveaufichecalcul.m1.Text = nombrechiffre & " x"
                    nouveaufichecalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveaufichecalcul.m3.Text = nombrechiffre & " x"
                        nouveaufichecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveaufichecalcul.m5.Text = nombrechiffre & " x"
                        nouveaufichecalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The counter goes up once per release that anchored, whichever attempt succeeded.
        ' Releases that leave early through Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        'REAPPARITION 17/ LE TRIANGLE S'IL N'EST PAS APPUYE
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attempt anchored, the piece goes back to triangle13_2's position, the same
            ' spot every failure path uses.
            Me.triangle13_1.Top = triangle13_2.Top
            Me.triangle13_1.Left = triangle13_2.Left
        End If

    End Sub

End Class
