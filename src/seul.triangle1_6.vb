' Handles a mouse release on the triangle1_6 piece. On a left or other non-right release it tries
' to snap the piece against an already placed piece in Panel1. Three anchor layouts are tried in
' order: anchor on the left, anchor on the right, then anchor above. Each layout checks the
' anchor's edge colour through couleur_triangle, reads its edge number through chiffrage, probes
' the two remaining sides for more neighbours and rejects a spot already held by an even-numbered
' piece. A completed placement opens a new calculseul form with one arithmetic pair per touching
' edge for the current operation, and raises the placed-piece counter. The steps pass data through
' form-level fields (couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb and the tr* flags)
' rather than parameters, so the order of assignments and calls matters.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rules used throughout: a control counts as a placed piece when it is disabled, and
    ''' triangle1_6 is disabled when it snaps and re-enabled when a later check rejects the spot.
    ''' Each rejection moves the piece back to triangle1_1's coordinates and leaves the handler at
    ''' once, so the calculation form and the counter update happen only when every check passes.
    ''' </summary>
    Private Sub triangle1_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_6.MouseUpEvent
        ' A right-button release hides this piece and shows triangle1_1 in front. The placement
        ' checks below do not run after a right release.
        If e.button = 2 Then
            triangle1_6.Visible = False
            triangle1_1.Visible = True
            triangle1_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag state; a release with any other button value except
        ' 2 still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags keep their values between calls, so they must be cleared on every
        ' release. trg1, trg2 and trg3 record which anchor layout snapped, and the trd* and trh*
        ' flags of that layout record whether its second and third neighbour checks found a
        ' partner; the later blocks branch on all of them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: 5 on its g side, 3 on its d side and 6 on its h side.
        ' When the calculation form is filled, each one is paired with the number read from the
        ' neighbour edge that touches that side.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 6
        ' First layout: look for a placed odd-numbered piece (suffix _1, _3 or _5, rows 1 to 61)
        ' with the snap spot 30 pixels to its right, so that the anchor's d edge faces this piece.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each of the 183 candidate names (61 rows times three suffixes), the whole of
                ' Panel1.Controls is walked and compared by name; a name that no control carries
                ' simply finds no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while the piece sits above the base: its Top
                        ' must be less than socle1.Top minus triangle1_1's height. For example,
                        ' socle1.Top 400 and a height of 50 require a Top under 350. The neighbour
                        ' checks further down do not repeat this test.
                        If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' triangle12_3 gives couleur1 "coul12_3d". couleur_triangle takes no
                            ' arguments; the key travels in couleur1 and the code then tests
                            ' couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is plus or minus 10 pixels on both axes, inclusive,
                            ' around (ctrl.Left + 30, ctrl.Top). Example: an anchor at Left 100,
                            ' Top 200 and this piece at Left 137, Top 195 give differences of 7
                            ' and -5, so the piece snaps to Left 130, Top 200.
                            If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left + 30) <= 10 And triangle1_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts codes 3 or 4. Across this handler, a g edge
                                ' accepts 1 or 4 and a b edge accepts 2 or 4, so code 4 passes
                                ' every edge test.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage also takes no arguments: the key goes into chiffre
                                    ' and the d-edge number is read back from chiffred, then kept
                                    ' as chiffre2d for the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and its Left plus 30,
                                    ' discarding the drop offset; the exact-equality neighbour
                                    ' checks that follow depend on these values.
                                    triangle1_6.Top = ctrl.Top
                                    triangle1_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' searches use to recognise placed pieces. This is why the
                                    ' overlap check later has to exclude triangle1_6 by name.
                                    triangle1_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece in range but with an incompatible colour is sent
                                    ' back to triangle1_1's position and nothing more is
                                    ' evaluated, so no form opens and the counter stays unchanged.
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check of the first layout: a placed piece exactly 30 pixels to the right on the
        ' same Top. No tolerance applies here, because the snap has already aligned this piece to
        ' the anchor's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour's g edge faces this piece's d side, so only
                                ' codes 1 or 4 are accepted, and its number lands in chiffre3g for
                                ' the second pair.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle1_6.Left + 30) = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap also re-enables the piece, so
                                        ' that it no longer counts as placed.
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check of the first layout: a placed piece whose Top is exactly 53 pixels above
        ' this one at the same Left. Its b edge must be code 2 or 4, and its number becomes
        ' chiffre4b for the third pair.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle1_6.Top - 53) = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: a placed even-numbered piece (_2, _4 or _6) at exactly this position
        ' means the slot is taken, so the move is undone. It runs even when nothing snapped; in
        ' that case only an exact coordinate match with the dropped position can trigger it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the snapped piece, which is itself disabled and
                            ' even-numbered, from matching its own position.
                            If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                triangle1_6.Enabled = True
                                triangle1_6.Top = triangle1_1.Top
                                triangle1_6.Left = triangle1_1.Left
                                triangle1_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a snapped first layout reaches here. Each completed drop creates and shows a fresh
        ' calculseul instance, and its fields are filled after Show.
        If trg1 = 1 Then
            Dim calculs As calculseul
            calculs = New calculseul
            calculs.Show()
            ' Timer2 is started and valide set to "1" for every completed drop; neither value is
            ' read again in this handler.
            Timer2.Enabled = True
            valide.Text = "1"
            valide.Text = "1"
            ' Pair 1 is the anchor's d number against this piece's g number. Operation 1 keeps a
            ' fixed order with "+", operations 2 and 4 put the larger value first for "-" and ":",
            ' and operation 3 picks a random order with "x".
            If operation = 1 Then
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Example with operation 2: chiffre2d 2 and chiffre1g 5 fail the test 2 > 5,
                    ' so chiffre1 shows 5 and chiffre2 shows 2, giving 5 - 2. Equal values take
                    ' the Else branch and show this piece's number first.
                    If chiffre2d > chiffre1g Then
                        calculs.chiffre1.Text = chiffre2d
                        calculs.chiffre2.Text = chiffre1g
                    Else
                        calculs.chiffre1.Text = chiffre1g
                        calculs.chiffre2.Text = chiffre2d
                    End If
                    calculs.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds the generator from the system timer before each draw.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2. For example, Rnd 0.7 gives 2.4, hence 2 and the reversed
                        ' order.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculs.chiffre1.Text = chiffre2d
                            calculs.chiffre2.Text = chiffre1g
                        Else
                            calculs.chiffre1.Text = chiffre1g
                            calculs.chiffre2.Text = chiffre2d
                        End If
                        calculs.signe1.Text = "x"
                    Else
                        ' For an operation value outside 1 to 4, no branch writes chiffre1,
                        ' chiffre2 or signe1, so they keep whatever calculseul starts with; the
                        ' same holds for the other pairs.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculs.chiffre1.Text = chiffre2d
                                calculs.chiffre2.Text = chiffre1g
                            Else
                                calculs.chiffre1.Text = chiffre1g
                                calculs.chiffre2.Text = chiffre2d
                            End If
                            calculs.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Pair 2 is filled only when the right neighbour was found: its g number chiffre3g
            ' against this piece's d number 3, with the same ordering rules as pair 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculs.chiffre3.Text = chiffre3g
                            calculs.chiffre4.Text = chiffre1d
                        Else
                            calculs.chiffre3.Text = chiffre1d
                            calculs.chiffre4.Text = chiffre3g
                        End If
                        calculs.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculs.chiffre3.Text = chiffre3g
                                calculs.chiffre4.Text = chiffre1d
                            Else
                                calculs.chiffre3.Text = chiffre1d
                                calculs.chiffre4.Text = chiffre3g
                            End If
                            calculs.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Pair 3 is filled only when the upper neighbour was found: its b number chiffre4b
            ' against this piece's h number 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre5.Text = chiffre4b
                    calculs.chiffre6.Text = chiffre1h
                    calculs.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculs.chiffre5.Text = chiffre4b
                                calculs.chiffre6.Text = chiffre1h
                            Else
                                calculs.chiffre5.Text = chiffre1h
                                calculs.chiffre6.Text = chiffre4b
                            End If
                            calculs.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculs.chiffre5.Text = chiffre4b
                                    calculs.chiffre6.Text = chiffre1h
                                Else
                                    calculs.chiffre5.Text = chiffre1h
                                    calculs.chiffre6.Text = chiffre4b
                                End If
                                calculs.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour shows "/" in both operand boxes and disables its answer field,
            ' so that row cannot be filled in. Pair 1 is never blanked because it always comes
            ' from the snapped edge.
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
            ' The total field is blanked only when both extra neighbours are missing; with one of
            ' them present, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a live row gets nombrechiffre
            ' followed by " x"; labels of blanked rows keep their defaults.
            If chiffremultiple = 1 Then
                calculs.m1.Text = nombrechiffre & " " & "x"
                calculs.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " " & "x"
                    calculs.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " " & "x"
                    calculs.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        ' Second layout, tried only when the first did not snap: the anchor now lies to the right,
        ' and the piece is placed 30 pixels to its left against the anchor's g edge (code 1 or 4).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit as the first layout.
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now centred on ctrl.Left - 30. An
                                ' anchor at Left 100, Top 200 and a drop at Left 62, Top 208 give
                                ' differences of -8 and 8, so the piece snaps to Left 70, Top 200.
                                If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left - 30) <= 10 And triangle1_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_6.Top = ctrl.Top
                                        triangle1_6.Left = ctrl.Left - 30
                                        triangle1_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this layout and is never
                                        ' reset in this handler.
                                        gauche = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second check of this layout: a placed piece exactly 30 pixels to the left. Its d
            ' edge (code 3 or 4) faces this piece's g side, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle1_6.Left - 30) = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check matches the first layout's and again writes chiffre4b,
            ' this time flagged by trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle1_6.Top - 53) = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Repeats the overlap test for the position chosen by this layout.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in the first layout with the sides swapped: pair 1 is the
            ' anchor's g number against d 3, pair 2 is the left neighbour's d number against g 5,
            ' and pair 3 is the upper neighbour against h 6.
            If trg2 = 1 Then
                Dim calculs2 As calculseul
                calculs2 = New calculseul
                calculs2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculs2.chiffre1.Text = chiffre2g
                            calculs2.chiffre2.Text = chiffre1d
                        Else
                            calculs2.chiffre1.Text = chiffre1d
                            calculs2.chiffre2.Text = chiffre2g
                        End If
                        calculs2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculs2.chiffre1.Text = chiffre2g
                                calculs2.chiffre2.Text = chiffre1d
                            Else
                                calculs2.chiffre1.Text = chiffre1d
                                calculs2.chiffre2.Text = chiffre2g
                            End If
                            calculs2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculs2.chiffre1.Text = chiffre2g
                                    calculs2.chiffre2.Text = chiffre1d
                                Else
                                    calculs2.chiffre1.Text = chiffre1d
                                    calculs2.chiffre2.Text = chiffre2g
                                End If
                                calculs2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculs2.chiffre3.Text = chiffre3d
                                calculs2.chiffre4.Text = chiffre1g
                            Else
                                calculs2.chiffre3.Text = chiffre1g
                                calculs2.chiffre4.Text = chiffre3d
                            End If
                            calculs2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculs2.chiffre3.Text = chiffre3d
                                    calculs2.chiffre4.Text = chiffre1g
                                Else
                                    calculs2.chiffre3.Text = chiffre1g
                                    calculs2.chiffre4.Text = chiffre3d
                                End If
                                calculs2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4b
                        calculs2.chiffre6.Text = chiffre1h
                        calculs2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculs2.chiffre5.Text = chiffre4b
                                calculs2.chiffre6.Text = chiffre1h
                            Else
                                calculs2.chiffre5.Text = chiffre1h
                                calculs2.chiffre6.Text = chiffre4b
                            End If
                            calculs2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculs2.chiffre5.Text = chiffre4b
                                    calculs2.chiffre6.Text = chiffre1h
                                Else
                                    calculs2.chiffre5.Text = chiffre1h
                                    calculs2.chiffre6.Text = chiffre4b
                                End If
                                calculs2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculs2.chiffre5.Text = chiffre4b
                                        calculs2.chiffre6.Text = chiffre1h
                                    Else
                                        calculs2.chiffre5.Text = chiffre1h
                                        calculs2.chiffre6.Text = chiffre4b
                                    End If
                                    calculs2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Blanking rules for missing neighbours are the same as in the first layout, keyed
                ' on trd2 and trh2.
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
                    calculs2.m1.Text = nombrechiffre & " " & "x"
                    calculs2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = nombrechiffre & " " & "x"
                        calculs2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = nombrechiffre & " " & "x"
                        calculs2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Third layout, tried only when neither side anchor snapped: the anchor sits above, and
        ' the piece is placed 53 pixels below it at the same Left against the anchor's b edge
        ' (code 2 or 4).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53-pixel offset is folded into the Top difference. With
                                ' ctrl.Top 200, any Top from 243 to 263 is accepted together with
                                ' a Left within 10 pixels of ctrl.Left, and the piece snaps to Top
                                ' 253.
                                If triangle1_6.Top - ctrl.Top - 53 <= 10 And triangle1_6.Top - ctrl.Top - 53 >= -10 And triangle1_6.Left - ctrl.Left <= 10 And triangle1_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_6.Top = ctrl.Top + 53
                                        triangle1_6.Left = ctrl.Left
                                        triangle1_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this layout the second check looks left: a placed piece 30 pixels to the left
            ' with d code 3 or 4, its number in chiffre3d, flagged by trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle1_6.Left - 30) = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third check looks right rather than up, since the anchor already covers the
            ' upper side: a piece 30 pixels to the right with g code 1 or 4, its number in
            ' chiffre4g, flagged by trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle1_6.Left + 30) = ctrl3.Left And triangle1_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test, applied to the spot below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs for this layout: the anchor's b number against h 6, the left neighbour's d
            ' number against g 5, and the right neighbour's g number against d 3.
            If trg3 = 1 Then
                Dim calculs3 As calculseul
                calculs3 = New calculseul
                calculs3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2b
                    calculs3.chiffre2.Text = chiffre1h
                    calculs3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculs3.chiffre1.Text = chiffre2b
                            calculs3.chiffre2.Text = chiffre1h
                        Else
                            calculs3.chiffre1.Text = chiffre1h
                            calculs3.chiffre2.Text = chiffre2b
                        End If
                        calculs3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculs3.chiffre1.Text = chiffre2b
                                calculs3.chiffre2.Text = chiffre1h
                            Else
                                calculs3.chiffre1.Text = chiffre1h
                                calculs3.chiffre2.Text = chiffre2b
                            End If
                            calculs3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculs3.chiffre1.Text = chiffre2b
                                    calculs3.chiffre2.Text = chiffre1h
                                Else
                                    calculs3.chiffre1.Text = chiffre1h
                                    calculs3.chiffre2.Text = chiffre2b
                                End If
                                calculs3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g
                        calculs3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculs3.chiffre3.Text = chiffre3d
                                calculs3.chiffre4.Text = chiffre1g
                            Else
                                calculs3.chiffre3.Text = chiffre1g
                                calculs3.chiffre4.Text = chiffre3d
                            End If
                            calculs3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculs3.chiffre3.Text = chiffre3d
                                    calculs3.chiffre4.Text = chiffre1g
                                Else
                                    calculs3.chiffre3.Text = chiffre1g
                                    calculs3.chiffre4.Text = chiffre3d
                                End If
                                calculs3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4g
                        calculs3.chiffre6.Text = chiffre1d
                        calculs3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculs3.chiffre5.Text = chiffre4g
                                calculs3.chiffre6.Text = chiffre1d
                            Else
                                calculs3.chiffre5.Text = chiffre1d
                                calculs3.chiffre6.Text = chiffre4g
                            End If
                            calculs3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calculs3.chiffre5.Text = chiffre4g
                                    calculs3.chiffre6.Text = chiffre1d
                                Else
                                    calculs3.chiffre5.Text = chiffre1d
                                    calculs3.chiffre6.Text = chiffre4g
                                End If
                                calculs3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculs3.chiffre5.Text = chiffre4g
                                        calculs3.chiffre6.Text = chiffre1d
                                    Else
                                        calculs3.chiffre5.Text = chiffre1d
                                        calculs3.chiffre6.Text = chiffre4g
                                    End If
                                    calculs3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing side neighbours are blanked as before; here trd3 stands for the left
                ' side and trh3 for the right side.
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
                    calculs3.m1.Text = nombrechiffre & " " & "x"
                    calculs3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = nombrechiffre & " " & "x"
                        calculs3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = nombrechiffre & " " & "x"
                        calculs3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' No layout snapped, so the piece returns to triangle1_1's position, the same spot used
        ' for every rejection. No re-enable is needed because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_6.Top = triangle1_1.Top
            triangle1_6.Left = triangle1_1.Left
        End If
        ' A set trg flag survives to this point only for drops that passed every check, since each
        ' rejection after a snap leaves through Exit Sub. The counter therefore counts completed
        ' placements and is shown as text in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
