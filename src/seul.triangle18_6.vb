' Handles the release of one draggable triangle piece (triangle18_6) and tries to dock it against
' pieces already placed in Panel1 (those with Enabled = False). Three docking attempts run in a
' fixed order: beside a neighbour on its left, then beside a neighbour on its right, then below a
' neighbour. A later attempt runs only when every earlier one found no piece within its snap
' window. Each candidate edge is checked by setting couleur1, calling couleur_triangle() and
' reading couleur, and its number is fetched by setting chiffre, calling chiffrage() and reading
' chiffreg, chiffred or chiffreb, so these form-level fields carry data between the helpers and
' this handler. A successful dock opens a calculseul window holding up to three operand pairs for
' the current operation and bumps the piece counter; a rejected drop sends the piece back to
' triangle18_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'fermeture du triangle dans lequel on est (coupures du même triangle dans une colonne)
    Private Sub triangle18_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_6.MouseUpEvent
        'fermeture par la droite
        If e.button = 2 Then
            ' Right-click hides this piece and shows triangle18_1 in its place; the rest of the
            ' routine does not run afterwards.
            triangle18_6.Visible = False : triangle18_1.Visible = True : triangle18_1.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag; any other button that is not the right
        ' one still runs the docking logic below with _mouseDown untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every drop starts with all nine match flags cleared. trgN records that attempt N found
        ' its first neighbour, trdN its second and trhN its third, and these flags alone decide
        ' which pairs are filled in the calculation window.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The piece's own three edge numbers are fixed at 3, 9 and 9 and are paired with the
        ' neighbours' edge numbers when the operands are laid out.
        chiffre1g = 3 : chiffre1d = 9 : chiffre1h = 9

        'initialisation du coup
        For a = 1 To 61
            ' Candidate names use 61 prefixes times the odd suffixes 1, 3 and 5, which gives 183
            ' names. Even-suffix pieces such as triangle18_6 are never candidates here, so the
            ' piece cannot match itself even after it has been disabled by a snap.
            For b = 1 To 5 Step 2

                ' For a = 12 and b = 3 this builds "triangle12_3".
                triangle = "triangle" & a & "_" & b

                ' Each generated name scans the whole Panel1 control collection, so a name with no
                ' control behind it simply produces no match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        'detection du triangle disponible à gauche
                        If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields "coul12_3d". The length 12 just reaches past
                            ' the end of the remaining text.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' The colour lookup runs for every placed candidate above the base
                            ' line, before the distance test. couleur is read only if the
                            ' candidate also lies within the snap window.
                            couleur_triangle()

                            ' The piece is accepted when it lies within 10 px on each axis of the
                            ' spot 30 px to the right of the candidate. For a candidate at Top
                            ' 100, Left 200 the target is (100, 230): a drop at (108, 222) passes,
                            ' while a Top of 112 fails.
                            If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left + 30) <= 10 And triangle18_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 fit on this side. Any other code for a
                                ' candidate inside the window rejects the whole drop.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, and chiffrage()
                                    ' leaves the edge number in chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset so that the
                                    ' exact-equality tests in the following stages can match;
                                    ' those stages have no tolerance.
                                    triangle18_6.Top = ctrl.Top
                                    triangle18_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' candidates are tested for.
                                    triangle18_6.Enabled = False
                                    ' The scan does not stop here. A later qualifying candidate is
                                    ' measured against the already snapped position and can
                                    ' overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On rejection the piece takes triangle18_1's coordinates and
                                    ' stays enabled. Leaving the handler skips the window and the
                                    ' counter.
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next
        Next

        'detection du triangle disponible en-dessous
        If trg1 = 1 Then

            ' The second neighbour is searched for only after a first snap, because its test uses
            ' the snapped coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Here the edge key ends in "g", for example "coul12_5g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px to the right of the snapped
                                ' piece with the same Top. Any offset means no pair, not a
                                ' rejection.
                                If triangle18_6.Left + 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then

                                    ' Colour codes 1 and 4 fit on this side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with the piece's own
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Because the piece was disabled when it snapped, a
                                        ' rejection at this stage must re-enable it so it can be
                                        ' dragged again.
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'detection du triangle disponible à droite
        If trg1 = 1 Then
            ' The third stage looks for a piece directly above the snapped one.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                ' The "b" edge of the piece above is the one checked here.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                couleur_triangle()

                                ' The neighbour must be exactly 53 px higher at the same Left.
                                If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then

                                    ' Colour codes 3 and 4 fit this edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is shared with the second attempt, which fills
                                        ' it in the same way for its third pair.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A wrong colour above undoes the snap, frees the piece
                                        ' again and abandons the drop.
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        triangle18_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'detection du triangle disponible en-haut
        For h = 1 To 61
            ' The overlap check covers the even-suffix names 2, 4 and 6 and runs whether or not a
            ' snap happened, so a drop onto an occupied slot is refused.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle18_6 is itself disabled
                            ' after snapping and always shares its own position. Without the test,
                            ' every successful snap would be refused.
                            If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                ' The piece is re-enabled and sent back; no window opens and the
                                ' counter is not touched, even though match flags may already be
                                ' set.
                                triangle18_6.Enabled = True
                                triangle18_6.Top = triangle18_1.Top
                                triangle18_6.Left = triangle18_1.Left
                                triangle18_6.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next
        Next

        'lancement du premier calcul
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful drop and is filled
            ' through its public controls right after Show().
            Dim calculgauche As New calculseul
            calculgauche.Show()
            ' Starts Timer2 and sets valide to "1" as the window opens.
            Timer2.Enabled = True : valide.Text = "1"

            ' operation selects the sign shown: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves
            ' the first pair's fields as the window created them.
            If operation = 1 Then
                calculgauche.chiffre1.Text = chiffre2d
                calculgauche.chiffre2.Text = chiffre1g
                calculgauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 5 and chiffre1g =
                ' 3 this shows "5 - 3". On a tie the else branch runs, which shows the same two
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() lies in [0, 1), so mul is 1 or 2. With Rnd = 0.7 the value is Int(1.4 + 1)
                ' = 2, which puts the piece's own number first.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division is laid out like subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = ":"
            End If

            ' The second pair exists only when a neighbour was found to the right; it pairs that
            ' neighbour's chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre3.Text = chiffre3g
                    calculgauche.chiffre4.Text = chiffre1d
                    calculgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication pair draws its own random order, so the three pairs can
                    ' differ.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = ":"
                End If
            End If

            ' The third pair pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre5.Text = chiffre4b
                    calculgauche.chiffre6.Text = chiffre1h
                    calculgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = ":"
                End If
            End If

            ' A missing pair is shown as "/" and its result box is disabled so nothing can be
            ' typed there.
            If trd1 = 0 Then
                calculgauche.chiffre3.Text = "/"
                calculgauche.chiffre4.Text = "/"
                calculgauche.resultat2.Text = "/"
                calculgauche.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculgauche.chiffre5.Text = "/"
                calculgauche.chiffre6.Text = "/"
                calculgauche.resultat3.Text = "/"
                calculgauche.resultat3.Enabled = False
            End If

            ' The total is disabled only when the first pair is the only one; with two or more
            ' pairs it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculgauche.total.Text = "/"
                calculgauche.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled pair gets the multiplier label built from
            ' nombrechiffre. Labels for empty pairs are left alone.
            If chiffremultiple = 1 Then
                calculgauche.m1.Text = nombrechiffre & " x"
                calculgauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculgauche.m3.Text = nombrechiffre & " x"
                    calculgauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculgauche.m5.Text = nombrechiffre & " x"
                    calculgauche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Reaching here with trg1 = 0 means no placed odd-suffix piece lay within the first
        ' attempt's window, because any candidate inside that window either snapped or ended the
        ' handler.
        If trg1 = 0 Then

            'initialisation du coup
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'detection du triangle disponible à gauche
                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                ' This attempt reads the candidate's "g" edge, for example
                                ' "coul7_1g".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' The target is now 30 px to the left of the candidate. For a
                                ' candidate at (100, 200) the piece must land within 10 px of
                                ' (100, 170).
                                If triangle18_6.Top - ctrl.Top <= 10 And triangle18_6.Top - ctrl.Top >= -10 And triangle18_6.Left - (ctrl.Left - 30) <= 10 And triangle18_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colour codes 1 and 4 fit here, as in the first attempt's
                                    ' second stage.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of this attempt's
                                        ' window.
                                        chiffre2g = chiffreg
                                        triangle18_6.Top = ctrl.Top
                                        triangle18_6.Left = ctrl.Left - 30
                                        triangle18_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch here leaves the piece enabled at
                                        ' triangle18_1's position and ends the handler.
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'detection du triangle disponible en-dessous
            If trg2 = 1 Then

                ' The second neighbour for this attempt sits on the other side, to the left of the
                ' snapped piece.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    ' This stage reads the "d" edge of that left neighbour.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    ' The neighbour must be exactly 30 px to the left with the
                                    ' same Top.
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then

                                        ' Colour codes 2 or 4 are required.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is also filled by the third attempt, but
                                            ' each attempt reads it only when its own flag is set.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snapped piece is freed and returned before
                                            ' exiting.
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detection du triangle disponible à droite
            If trg2 = 1 Then
                ' As in the first attempt, the third stage looks for a piece exactly above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                    couleur_triangle()

                                    ' The test needs a 53 px vertical gap and the same Left, with
                                    ' no tolerance.
                                    If triangle18_6.Top - 53 = ctrl3.Top And triangle18_6.Left = ctrl3.Left Then

                                        ' Colour codes 3 and 4 fit this edge.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' The value goes into the same chiffre4b field the
                                            ' first attempt uses.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' A wrong colour above undoes the snap and frees the
                                            ' piece.
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detection du triangle disponible en-haut
            For h = 1 To 61
                ' The same overlap check as before runs for this attempt.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' triangle18_6 is excluded here for the same reason as in the
                                ' first attempt: after snapping it is disabled at its own
                                ' position.
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                    ' The snap is undone and the handler ends, so no window opens
                                    ' for a blocked slot.
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'lancement du premier calcul
            If trg2 = 1 Then
                ' This attempt's window takes the same layout as the first, with the pairs drawn
                ' from the opposite edges.
                Dim calculdroite As New calculseul
                calculdroite.Show()
                Timer2.Enabled = True : valide.Text = "1"

                ' The first pair here joins the right-hand neighbour's chiffre2g to the piece's
                ' own chiffre1d.
                If operation = 1 Then
                    calculdroite.chiffre1.Text = chiffre2g
                    calculdroite.chiffre2.Text = chiffre1d
                    calculdroite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value is shown first for subtraction; a tie falls to the else
                    ' branch.
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh random order is drawn for multiplication, with mul being 1 or 2 as
                    ' before.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division uses the same larger-first rule.
                    If chiffre2g > chiffre1d Then
                        calculdroite.chiffre1.Text = chiffre2g
                        calculdroite.chiffre2.Text = chiffre1d
                    Else
                        calculdroite.chiffre1.Text = chiffre1d
                        calculdroite.chiffre2.Text = chiffre2g
                    End If
                    calculdroite.signe1.Text = ":"
                End If

                ' The second pair joins chiffre3d from the left neighbour to chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdroite.chiffre3.Text = chiffre3d
                        calculdroite.chiffre4.Text = chiffre1g
                        calculdroite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroite.chiffre3.Text = chiffre3d
                            calculdroite.chiffre4.Text = chiffre1g
                        Else
                            calculdroite.chiffre3.Text = chiffre1g
                            calculdroite.chiffre4.Text = chiffre3d
                        End If
                        calculdroite.signe2.Text = ":"
                    End If
                End If

                ' The third pair, chiffre4b with chiffre1h, is built exactly as in the first
                ' attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdroite.chiffre5.Text = chiffre4b
                        calculdroite.chiffre6.Text = chiffre1h
                        calculdroite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculdroite.chiffre5.Text = chiffre4b
                            calculdroite.chiffre6.Text = chiffre1h
                        Else
                            calculdroite.chiffre5.Text = chiffre1h
                            calculdroite.chiffre6.Text = chiffre4b
                        End If
                        calculdroite.signe3.Text = ":"
                    End If
                End If

                ' Pairs without a neighbour are shown as "/" and their result boxes are locked.
                If trd2 = 0 Then
                    calculdroite.chiffre3.Text = "/"
                    calculdroite.chiffre4.Text = "/"
                    calculdroite.resultat2.Text = "/"
                    calculdroite.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculdroite.chiffre5.Text = "/"
                    calculdroite.chiffre6.Text = "/"
                    calculdroite.resultat3.Text = "/"
                    calculdroite.resultat3.Enabled = False
                End If

                ' The total is locked only when both extra pairs are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calculdroite.total.Text = "/"
                    calculdroite.total.Enabled = False
                End If

                ' Multiplier labels are added only for pairs that exist.
                If chiffremultiple = 1 Then
                    calculdroite.m1.Text = nombrechiffre & " x"
                    calculdroite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdroite.m3.Text = nombrechiffre & " x"
                        calculdroite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdroite.m5.Text = nombrechiffre & " x"
                        calculdroite.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only when neither sideways attempt found a candidate in its
        ' window.
        If trg1 = 0 And trg2 = 0 Then

            'initialisation du coup
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'detection du triangle disponible à gauche
                            If ctrl.Enabled = False And triangle18_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The "b" edge of a candidate above is checked here, for example
                                ' "coul3_5b".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()

                                ' The piece must sit about 53 px below the candidate and within 10
                                ' px on both axes. For a candidate at (100, 200), a drop at (160,
                                ' 195) gives 160 - 100 - 53 = 7 and 195 - 200 = -5, so it is
                                ' accepted.
                                If triangle18_6.Top - ctrl.Top - 53 <= 10 And triangle18_6.Top - ctrl.Top - 53 >= -10 And triangle18_6.Left - ctrl.Left <= 10 And triangle18_6.Left - ctrl.Left >= -10 Then

                                    ' Colour codes 3 and 4 fit this edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 px under the
                                        ' candidate so the exact side tests that follow can match.
                                        triangle18_6.Top = ctrl.Top + 53
                                        triangle18_6.Left = ctrl.Left
                                        triangle18_6.Enabled = False
                                        ' trg3 gates the side stages and the window for this
                                        ' attempt.
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch sends the piece back and leaves it
                                        ' enabled.
                                        triangle18_6.Top = triangle18_1.Top
                                        triangle18_6.Left = triangle18_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'detection du triangle disponible à droite
            If trg3 = 1 Then

                ' Despite the neighbouring comment, this stage looks for a piece exactly 30 px to
                ' the left and reads its "d" edge.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    ' An exact offset is required; a near miss simply leaves trd3
                                    ' at 0.
                                    If triangle18_6.Left - 30 = ctrl2.Left And triangle18_6.Top = ctrl2.Top Then

                                        ' Colour codes 2 and 4 are accepted.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' The value is stored in chiffre3d, the same field the
                                            ' second attempt uses.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' The snapped piece is re-enabled and returned before
                                            ' exiting.
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detection du triangle disponible en-dessous
            If trg3 = 1 Then
                ' Despite the neighbouring comment, this stage looks for a piece exactly 30 px to
                ' the right and reads its "g" edge.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    ' The neighbour must share the Top and sit exactly 30 px to
                                    ' the right.
                                    If triangle18_6.Left + 30 = ctrl3.Left And triangle18_6.Top = ctrl3.Top Then

                                        ' Colour codes 1 and 4 are accepted.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g is the only "g" operand used for a third
                                            ' pair.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch undoes the snap and ends the handler.
                                            triangle18_6.Top = triangle18_1.Top
                                            triangle18_6.Left = triangle18_1.Left
                                            triangle18_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detection du triangle disponible en-haut
            For h = 1 To 61
                ' The same overlap check runs once more for this attempt.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The self-exclusion is needed here too, because the snapped piece
                                ' is disabled at its own position.
                                If triangle18_6.Top = ctrl4.Top And triangle18_6.Left = ctrl4.Left And ctrl4.Name <> "triangle18_6" Then
                                    triangle18_6.Enabled = True
                                    triangle18_6.Top = triangle18_1.Top
                                    triangle18_6.Left = triangle18_1.Left
                                    triangle18_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'lancement du premier calcul
            If trg3 = 1 Then
                ' Opens the calculation window for a docking under another piece.
                Dim calculhaut As New calculseul
                calculhaut.Show()
                Timer2.Enabled = True : valide.Text = "1"

                ' The first pair joins the upper piece's chiffre2b to chiffre1h.
                If operation = 1 Then
                    calculhaut.chiffre1.Text = chiffre2b
                    calculhaut.chiffre2.Text = chiffre1h
                    calculhaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first for subtraction.
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order for multiplication is random, with mul being 1 or 2.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division also puts the larger operand first.
                    If chiffre2b > chiffre1h Then
                        calculhaut.chiffre1.Text = chiffre2b
                        calculhaut.chiffre2.Text = chiffre1h
                    Else
                        calculhaut.chiffre1.Text = chiffre1h
                        calculhaut.chiffre2.Text = chiffre2b
                    End If
                    calculhaut.signe1.Text = ":"
                End If

                ' The second pair joins the left neighbour's chiffre3d to chiffre1g.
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
                        Randomize() : mul = Int((2 * Rnd()) + 1)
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

                ' The third pair joins the right neighbour's chiffre4g to chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculhaut.chiffre5.Text = chiffre4g
                        calculhaut.chiffre6.Text = chiffre1d
                        calculhaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' The larger value goes first; on a tie the piece's own number comes
                        ' first.
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculhaut.chiffre5.Text = chiffre4g
                            calculhaut.chiffre6.Text = chiffre1d
                        Else
                            calculhaut.chiffre5.Text = chiffre1d
                            calculhaut.chiffre6.Text = chiffre4g
                        End If
                        calculhaut.signe3.Text = ":"
                    End If
                End If

                ' Pairs without a neighbour are blanked with "/" and locked.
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

                ' The total is locked only when the first pair is the sole one.
                If trd3 = 0 And trh3 = 0 Then
                    calculhaut.total.Text = "/"
                    calculhaut.total.Enabled = False
                End If

                ' Multiplier labels are added only for pairs that exist.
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

        ' This is reached only when no attempt found any candidate in its window. The piece is
        ' moved to triangle18_1's position and keeps its enabled and visible state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_6.Top = triangle18_1.Top
            triangle18_6.Left = triangle18_1.Left
        End If

        ' The counter rises by one per successful dock, whichever attempt made it. No exit path
        ' reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count as text.
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
