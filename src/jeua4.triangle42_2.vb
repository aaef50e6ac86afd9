' Handles the release of the draggable piece triangle42_2 on the Panel1 board. A button-2 release
' swaps it for triangle42_3. Any other release tests the drop against disabled pieces named
' triangleN_1, triangleN_3 or triangleN_5 in up to three fallback passes: beside a piece on its
' left, beside a piece on its right, then below a piece. A pass snaps the piece and then looks for
' two more neighbours, handing "coul…" strings to couleur_triangle() and chiffrage() and reading
' back couleur, chiffred, chiffreg and chiffreb. Every rejection sends the piece to triangle42_1's
' position and leaves early. A successful pass opens a calculseul form with one arithmetic row per
' matched edge and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results are written into form fields and controls, not returned. The three passes run in a
    ''' fixed order and each later one runs only if the earlier ones snapped nothing, so that order
    ''' decides which placement wins when several would fit.
    ''' </summary>
    Private Sub triangle42_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_2.MouseUpEvent
        ' Button code 2 hides this piece and shows triangle42_3 in front of the others. It returns
        ' before any placement test, so no flag, position or counter changes on that release.
        If e.button = 2 Then
            triangle42_2.Visible = False
            triangle42_3.Visible = True
            triangle42_3.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. Any code other than 1 or 2 still runs the whole
        ' placement logic below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are form fields, so each release must zero them first, or a match from an
        ' earlier drop would reopen the popup or raise the counter. trgN records that pass N
        ' snapped the piece; trdN and trhN record that pass N also found its second and third
        ' neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '_________________________________________________________recuperation des chiffres du triangle 
        chiffre1g = 7
        ' These are this piece's own numbers, set with chiffre1g just above. Every popup row pairs
        ' a neighbour's number with one of them: a neighbour's 'd' number with chiffre1g, a 'g'
        ' number with chiffre1d, and a 'b' number with chiffre1h. For example, pass 1 shows
        ' chiffre2d against 7.
        chiffre1d = 7
        chiffre1h = 3
        ' Pass 1 looks for a placed piece 30 pixels to the left of the drop point. For a from 1 to
        ' 61 and odd suffixes 1, 3 and 5, a name is built and looked up by scanning every Panel1
        ' control. That is 183 names, each compared against the whole control list. Names with no
        ' matching control are passed over without effect.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop is also ignored
                        ' unless triangle42_2's top is above socle1.Top minus triangle1_1.Height.
                        ' With socle1.Top at 500 and a height of 53, the piece needs a Top under
                        ' 447.
                        If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then
                            '___________________________________________________________couleur du triangle
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle17_3" becomes "coul17_3d". couleur_triangle() runs on every
                            ' disabled candidate, before the position test, so couleur is
                            ' overwritten for each piece scanned and is only tested when the
                            ' position matches.
                            couleur_triangle()

                            ' The window is ±10 pixels on both axes around the point (ctrl.Left +
                            ' 30, ctrl.Top). With ctrl at Left 200, Top 100, a drop at Left 235,
                            ' Top 95 gives 5 and -5, so it passes. A colour code of 1 or 4 then
                            ' snaps the piece to Left 230, Top 100.
                            If (triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10) And (triangle42_2.Left - (ctrl.Left + 30) <= 10 And triangle42_2.Left - (ctrl.Left + 30) >= -10) Then

                                '___________________________________________________________couleur du triangle
                                If couleur = 1 Or couleur = 4 Then

                                    '_______________________________________________________________________chiffre du triangle
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The same "coul…d" string goes through chiffre. The value
                                    ' read back from chiffred is kept in chiffre2d for the first
                                    ' popup row.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact slot. The neighbour tests that
                                    ' follow compare coordinates by strict equality and only work
                                    ' from this exact position.
                                    triangle42_2.Top = ctrl.Top
                                    triangle42_2.Left = ctrl.Left + 30
                                    ' Enabled = False is what every scan here treats as a placed
                                    ' piece. It therefore also makes triangle42_2 visible to the
                                    ' overlap guard further down.
                                    triangle42_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A piece in range whose colour is not 1 or 4 goes back to
                                    ' triangle42_1's coordinates. Leaving here skips the other
                                    ' passes, the popup and the counter for this drop.
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '________________________________________________________________________________________angle inferieur gauche
        If trg1 = 1 Then
            ' This is the second neighbour for pass 1. It must be a placed odd-suffix piece
            ' exactly 30 pixels right of the snapped piece at the same Top, and its 'g' colour
            ' must be 2 or 4. There is no tolerance here.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                '_______________________________________________________________couleur du triangle
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' The string now ends in "g", for example "coul17_3g" for
                                ' triangle17_3. The colour lookup runs for every disabled piece,
                                ' not only the one at the exact slot.
                                couleur_triangle()
                                ' A piece snapped at Left 230, Top 100 needs this neighbour at
                                ' exactly Left 260, Top 100.
                                If (triangle42_2.Left + 30 = ctrl2.Left) And (triangle42_2.Top = ctrl2.Top) Then
                                    '___________________________________________________________couleur du triangle
                                    If couleur = 2 Or couleur = 4 Then
                                        '_______________________________________________________________________chiffre du triangle
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' chiffreg, read after chiffrage(), becomes chiffre3g.
                                        ' Raising trd1 makes the popup fill its second row.
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A neighbour in the right place with the wrong colour
                                        ' undoes the whole drop: the piece goes back to
                                        ' triangle42_1's position and is enabled again. trg1 stays
                                        ' 1, but leaving here skips the popup and the counter.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '________________________________________________________________________________ triangle inferieur
        If trg1 = 1 Then
            ' This is the third neighbour for pass 1. It must be a placed piece exactly 53 pixels
            ' above at the same Left. A piece snapped at Top 100, Left 230 needs one at Top 47,
            ' Left 230.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                '___________________________________________________________couleur du triangle
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                ' The colour string ends in "b" for this edge.
                                couleur_triangle()
                                ' On this edge any colour code from 1 to 4 is accepted. Any other
                                ' value, 0 included, rejects the drop through the Else branch.
                                If (triangle42_2.Top - 53 = ctrl3.Top) And (triangle42_2.Left = ctrl3.Left) Then
                                    '____________________________________________________________couleur du triangle
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        '_________________________________________________________chiffre du triangle
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        ' The neighbour's number from chiffreb goes into chiffre4b
                                        ' for the third row, and trh1 enables that row.
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        ' This rejection works the same way as for the second
                                        ' neighbour. The piece returns to triangle42_1's position
                                        ' enabled, and neither the popup nor the counter is
                                        ' touched.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '________________________________________________________________________________on valide si le triangle n'est pas a bonne place
        For h = 1 To 61
            ' This overlap guard scans the even-suffix pieces _2, _4 and _6. If a placed one sits
            ' at exactly the same Top and Left, the drop is undone. triangle42_2 has an even
            ' suffix and has just been disabled, so its own name must be excluded or it would
            ' always match itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The test is an exact match, not the ±10 window. It runs even when
                            ' pass 1 snapped nothing, and then it checks the raw drop position.
                            If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                ' This undo also discards any neighbours already recorded. The
                                ' early exit keeps the popup closed and the counter unchanged.
                                triangle42_2.Enabled = True
                                triangle42_2.Top = triangle42_1.Top
                                triangle42_2.Left = triangle42_1.Left
                                triangle42_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '__________________________________________________________________________________________________menu triangle vierge
        If trg1 = 1 Then

            ' Each successful pass-1 drop creates and shows a new calculseul form, and its labels
            ' are filled after it appears. Every row holds two numbers and a sign chosen by
            ' operation.
            Dim test6 As New calculseul
            test6.Show()


            ' With operation 1 the row is an addition, with the neighbour's number first:
            ' chiffre2d then chiffre1g.
            If operation = 1 Then
                test6.chiffre1.Text = chiffre2d
                test6.chiffre2.Text = chiffre1g
                test6.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger number goes first. With chiffre2d = 4 and
                    ' chiffre1g = 7 the row reads 7 - 4. On a tie the Else branch puts this
                    ' piece's own number first.
                    If chiffre2d > chiffre1g Then
                        test6.chiffre1.Text = chiffre2d
                        test6.chiffre2.Text = chiffre1g
                    Else
                        test6.chiffre1.Text = chiffre1g
                        test6.chiffre2.Text = chiffre2d
                    End If
                    test6.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize with no argument reseeds from the system timer. Because Rnd is
                        ' at least 0 and below 1, Int(2 * Rnd() + 1) is always 1 or 2, and that
                        ' coin toss only decides which factor is shown first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test6.chiffre1.Text = chiffre2d
                            test6.chiffre2.Text = chiffre1g
                        Else
                            test6.chiffre1.Text = chiffre1g
                            test6.chiffre2.Text = chiffre2d
                        End If
                        test6.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger number first, as the dividend. An
                            ' operation value outside 1 to 4 leaves the row's labels unchanged.
                            If chiffre2d > chiffre1g Then
                                test6.chiffre1.Text = chiffre2d
                                test6.chiffre2.Text = chiffre1g
                            Else
                                test6.chiffre1.Text = chiffre1g
                                test6.chiffre2.Text = chiffre2d
                            End If
                            test6.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row exists only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same four rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    test6.chiffre3.Text = chiffre3g
                    test6.chiffre4.Text = chiffre1d
                    test6.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre3g = 9 and chiffre1d = 7 the row reads 9 - 7. If chiffre3g
                        ' were 5, it would read 7 - 5.
                        If chiffre3g > chiffre1d Then
                            test6.chiffre3.Text = chiffre3g
                            test6.chiffre4.Text = chiffre1d
                        Else
                            test6.chiffre3.Text = chiffre1d
                            test6.chiffre4.Text = chiffre3g
                        End If
                        test6.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' A fresh coin toss is made for each row, so the factor order can
                            ' differ between rows of the same popup.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                test6.chiffre3.Text = chiffre3g
                                test6.chiffre4.Text = chiffre1d
                            Else
                                test6.chiffre3.Text = chiffre1d
                                test6.chiffre4.Text = chiffre3g
                            End If
                            test6.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    test6.chiffre3.Text = chiffre3g
                                    test6.chiffre4.Text = chiffre1d
                                Else
                                    test6.chiffre3.Text = chiffre1d
                                    test6.chiffre4.Text = chiffre3g
                                End If
                                test6.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, again under the
            ' same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    test6.chiffre5.Text = chiffre4b
                    test6.chiffre6.Text = chiffre1h
                    test6.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger first again, so chiffre4b = 2 and chiffre1h = 3 give 3 - 2.
                        If chiffre4b > chiffre1h Then
                            test6.chiffre5.Text = chiffre4b
                            test6.chiffre6.Text = chiffre1h
                        Else
                            test6.chiffre5.Text = chiffre1h
                            test6.chiffre6.Text = chiffre4b
                        End If
                        test6.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                test6.chiffre5.Text = chiffre4b
                                test6.chiffre6.Text = chiffre1h
                            Else
                                test6.chiffre5.Text = chiffre1h
                                test6.chiffre6.Text = chiffre4b
                            End If
                            test6.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    test6.chiffre5.Text = chiffre4b
                                    test6.chiffre6.Text = chiffre1h
                                Else
                                    test6.chiffre5.Text = chiffre1h
                                    test6.chiffre6.Text = chiffre4b
                                End If
                                test6.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If

            ' A row without a neighbour is filled with "/" and its answer box is disabled, so only
            ' matched edges ask for a result.
            If trd1 = 0 Then
                test6.chiffre3.Text = "/"
                test6.chiffre4.Text = "/"
                test6.resultat2.Text = "/"
                test6.resultat2.Enabled = False
            End If
            ' The third row is handled the same way, through resultat3.
            If trh1 = 0 Then
                test6.chiffre5.Text = "/"
                test6.chiffre6.Text = "/"
                test6.resultat3.Text = "/"
                test6.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is disabled too and the first row is the only
            ' calculation left.
            If trd1 = 0 And trh1 = 0 Then
                test6.total.Text = "/"
                test6.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label reading nombrechiffre &
            ' " x". For example, nombrechiffre 3 shows "3 x". Rows left as "/" get no label.
            If chiffremultiple = 1 Then
                test6.m1.Text = nombrechiffre & " x"
                test6.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    test6.m3.Text = nombrechiffre & " x"
                    test6.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    test6.m5.Text = nombrechiffre & " x"
                    test6.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '_______________________________________________________on recommence le jeu si le triangle gauche n'a pas fonctionne
        If trg1 = 0 Then
            '________________________________________________________________________angle inferieur gauche
            For a = 1 To 61
                ' Pass 2 runs only when pass 1 snapped nothing, and because pass 1 leaves early on
                ' a colour mismatch, reaching it means nothing fell in pass 1's window. The placed
                ' piece must now be 30 pixels to the right, so the slot is ctrl.Left - 30 and the
                ' neighbour's 'g' colour is the one tested.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then
                                '____________________________________________________________couleur du triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                ' Here "triangle17_3" gives "coul17_3g". The socle1 height limit
                                ' from pass 1 applies again.
                                couleur_triangle()
                                ' This is pass 1's window mirrored. With ctrl at Left 260, Top
                                ' 100, a drop at Left 225, Top 104 gives -5 and 4, so it passes. A
                                ' colour of 2 or 4 then snaps the piece to Left 230, Top 100.
                                If (triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10) And (triangle42_2.Left - (ctrl.Left - 30) <= 10 And triangle42_2.Left - (ctrl.Left - 30) >= -10) Then
                                    '____________________________________________________________couleur du triangle
                                    If couleur = 2 Or couleur = 4 Then
                                        '____________________________________________________________chiffre du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        ' chiffreg, read after chiffrage(), becomes chiffre2g for
                                        ' the first row of this pass's popup.
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' This snaps and disables the piece, as in pass 1, so that
                                        ' the exact-equality neighbour tests can use its
                                        ' coordinates.
                                        triangle42_2.Top = ctrl.Top
                                        triangle42_2.Left = ctrl.Left - 30
                                        triangle42_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is raised only on this pass, and nothing in this
                                        ' handler reads it.
                                        gauche = 1

                                    Else
                                        ' A wrong colour sends the piece back to triangle42_1 and
                                        ' leaves. Enabled is left as it is.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '_________________________________________________________________________________________________________angle inferieur droit
            If trg2 = 1 Then
                ' This is the second neighbour for pass 2. It must be a placed piece exactly 30
                ' pixels to the left at the same Top, with a 'd' colour of 1 or 4. A piece snapped
                ' at Left 230 needs it at Left 200.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    '___________________________________________________________couleur du triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Strict equality again relies on the snap just made.
                                    If (triangle42_2.Left - 30 = ctrl2.Left) And (triangle42_2.Top = ctrl2.Top) Then
                                        '____________________________________________________________couleur du triangle
                                        If couleur = 1 Or couleur = 4 Then
                                            '_____________________________________________________________chiffre du triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffred from this neighbour becomes chiffre3d, and
                                            ' trd2 enables the second row.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' A correctly placed neighbour with the wrong colour
                                            ' undoes the snap. The piece is enabled again before
                                            ' leaving, so no popup or count follows.
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '______________________________________________________________________________________________________angle inferieur

            If trg2 = 1 Then
                ' The third neighbour for pass 2 uses the same test as pass 1: exactly 53 pixels
                ' above, any 'b' colour from 1 to 4. Its number is written to chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    '____________________________________________________________couleur du triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle42_2.Top - 53 = ctrl3.Top) And (triangle42_2.Left = ctrl3.Left) Then
                                        '_____________________________________________________________couleur du triangle
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            '____________________________________________________________chiffre du triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            ' trh2 enables the third row of this pass's popup.
                                            trh2 = 1

                                        Else
                                            ' This rejection matches the other neighbour
                                            ' rejections: the piece goes home enabled, and the
                                            ' early exit blocks the popup and the counter.
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '________________________________________________________________________________on valide si le triangle n'est pas a bonne place
            For h = 1 To 61
                ' The overlap guard repeats for pass 2, with the same exact-position test and the
                ' same exclusion of triangle42_2's own name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '_________________________________________________________________________________________________menu triangle vierge

            If trg2 = 1 Then

                ' In the popup for pass 2, the first row pairs chiffre2g with chiffre1d, the
                ' second pairs chiffre3d with chiffre1g, and the third pairs chiffre4b with
                ' chiffre1h. The sign and ordering rules are the same as in pass 1.
                Dim test7 As New calculseul
                test7.Show()

                If operation = 1 Then
                    test7.chiffre1.Text = chiffre2g
                    test7.chiffre2.Text = chiffre1d
                    test7.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre2g = 9 and chiffre1d = 7, subtraction shows 9 - 7. If
                        ' chiffre2g were 7, the tie would put chiffre1d first.
                        If chiffre2g > chiffre1d Then
                            test7.chiffre1.Text = chiffre2g
                            test7.chiffre2.Text = chiffre1d
                        Else
                            test7.chiffre1.Text = chiffre1d
                            test7.chiffre2.Text = chiffre2g
                        End If
                        test7.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' As in pass 1, this coin toss affects only which factor is shown
                            ' first, never the numbers themselves.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                test7.chiffre1.Text = chiffre2g
                                test7.chiffre2.Text = chiffre1d
                            Else
                                test7.chiffre1.Text = chiffre1d
                                test7.chiffre2.Text = chiffre2g
                            End If
                            test7.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    test7.chiffre1.Text = chiffre2g
                                    test7.chiffre2.Text = chiffre1d
                                Else
                                    test7.chiffre1.Text = chiffre1d
                                    test7.chiffre2.Text = chiffre2g
                                End If
                                test7.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row appears only if the left-hand neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        test7.chiffre3.Text = chiffre3d
                        test7.chiffre4.Text = chiffre1g
                        test7.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            ' With chiffre3d = 3 and chiffre1g = 7 the row reads 7 - 3.
                            If chiffre3d > chiffre1g Then
                                test7.chiffre3.Text = chiffre3d
                                test7.chiffre4.Text = chiffre1g
                            Else
                                test7.chiffre3.Text = chiffre1g
                                test7.chiffre4.Text = chiffre3d
                            End If
                            test7.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    test7.chiffre3.Text = chiffre3d
                                    test7.chiffre4.Text = chiffre1g
                                Else
                                    test7.chiffre3.Text = chiffre1g
                                    test7.chiffre4.Text = chiffre3d
                                End If
                                test7.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        test7.chiffre3.Text = chiffre3d
                                        test7.chiffre4.Text = chiffre1g
                                    Else
                                        test7.chiffre3.Text = chiffre1g
                                        test7.chiffre4.Text = chiffre3d
                                    End If
                                    test7.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row appears only if a neighbour was found 53 pixels above.
                If trh2 = 1 Then

                    If operation = 1 Then
                        test7.chiffre5.Text = chiffre4b
                        test7.chiffre6.Text = chiffre1h
                        test7.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                test7.chiffre5.Text = chiffre4b
                                test7.chiffre6.Text = chiffre1h
                            Else
                                test7.chiffre5.Text = chiffre1h
                                test7.chiffre6.Text = chiffre4b
                            End If
                            test7.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    test7.chiffre5.Text = chiffre4b
                                    test7.chiffre6.Text = chiffre1h
                                Else
                                    test7.chiffre5.Text = chiffre1h
                                    test7.chiffre6.Text = chiffre4b
                                End If
                                test7.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        test7.chiffre5.Text = chiffre4b
                                        test7.chiffre6.Text = chiffre1h
                                    Else
                                        test7.chiffre5.Text = chiffre1h
                                        test7.chiffre6.Text = chiffre4b
                                    End If
                                    test7.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If


                ' Unmatched rows show "/" and lose their answer box, as in pass 1.
                If trd2 = 0 Then
                    test7.chiffre3.Text = "/"
                    test7.chiffre4.Text = "/"
                    test7.resultat2.Text = "/"
                    test7.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    test7.chiffre5.Text = "/"
                    test7.chiffre6.Text = "/"
                    test7.resultat3.Text = "/"
                    test7.resultat3.Enabled = False
                End If
                ' With both extra rows missing, the total box is disabled as well.
                If trd2 = 0 And trh2 = 0 Then
                    test7.total.Text = "/"
                    test7.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule: only rows that were filled get them.
                If chiffremultiple = 1 Then
                    test7.m1.Text = nombrechiffre & " x"
                    test7.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test7.m3.Text = nombrechiffre & " x"
                        test7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test7.m5.Text = nombrechiffre & " x"
                        test7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Pass 3 runs only when neither side pass snapped. The placed piece must sit 53 pixels
        ' above the drop point, and it is matched on its 'b' colour.
        If trg1 = 0 And trg2 = 0 Then
            '___________________________________________________________________________________________angle inferieur gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then
                                '_____________________________________________________________couleur du triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                ' The string now ends in "b". The socle1 limit still filters out
                                ' low drops.
                                couleur_triangle()

                                ' Both Top - ctrl.Top - 53 and Left - ctrl.Left must lie between
                                ' -10 and 10. With ctrl at Top 100, Left 200, a drop at Top 160,
                                ' Left 195 gives 7 and -5, so the piece snaps to Top 153, Left
                                ' 200.
                                If (triangle42_2.Top - ctrl.Top - 53 <= 10 And triangle42_2.Top - ctrl.Top - 53 >= -10) And (triangle42_2.Left - ctrl.Left <= 10 And triangle42_2.Left - ctrl.Left >= -10) Then
                                    '_____________________________________________________________couleur du triangle
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        '__________________________________________________________chiffre du triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        ' Any colour from 1 to 4 was accepted just above. The
                                        ' number read from chiffreb is kept in chiffre2b for the
                                        ' first row.
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The piece snaps exactly 53 pixels below the placed piece
                                        ' and is disabled, so the sideways neighbour tests can use
                                        ' strict equality.
                                        triangle42_2.Top = ctrl.Top + 53
                                        triangle42_2.Left = ctrl.Left
                                        triangle42_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A colour outside 1 to 4 sends the piece home and leaves,
                                        ' so no popup and no count follow.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '________________________________________________________________________________________________________________angle inferieur droit
            If trg3 = 1 Then
                ' This is the second neighbour for pass 3. It must be a placed piece exactly 30
                ' pixels to the left at the same Top, with a 'd' colour of 1 or 4. Its number goes
                ' to chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    '___________________________________________________________couleur du triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle42_2.Left - 30 = ctrl2.Left) And (triangle42_2.Top = ctrl2.Top) Then
                                        '___________________________________________________________couleur du triangle
                                        If couleur = 1 Or couleur = 4 Then
                                            '_______________________________________________________________________chiffre du triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' trd3 enables the second row, which pairs this number
                                            ' with chiffre1g.
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            ' A neighbour with the wrong colour undoes the snap,
                                            ' enables the piece again and leaves.
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '________________________________________________________________________________________________________________________angle inferieur

            If trg3 = 1 Then
                ' The third neighbour in pass 3 is sideways, not above. It must be exactly 30
                ' pixels to the right at the same Top, with a 'g' colour of 2 or 4. A piece
                ' snapped at Left 200 needs it at Left 230.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    '___________________________________________________________couleur du triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle42_2.Left + 30 = ctrl3.Left) And (triangle42_2.Top = ctrl3.Top) Then
                                        '___________________________________________________________couleur du triangle
                                        If couleur = 2 Or couleur = 4 Then
                                            '______________________________________________________________chiffre du triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffreg becomes chiffre4g, and trh3 enables the
                                            ' third row, which pairs it with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' The rejection is the same as on the other edge: the
                                            ' piece goes home enabled and the handler leaves.
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '________________________________________________________________________________on valide si le triangle n'est pas a bonne place
            For h = 1 To 61
                ' The overlap guard repeats for pass 3 with the same exact match and
                ' self-exclusion.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '________________________________________________________________________________________________________menu triangle vierge
            If trg3 = 1 Then

                ' In the popup for pass 3, the rows pair chiffre2b with chiffre1h, chiffre3d with
                ' chiffre1g, and chiffre4g with chiffre1d.
                Dim test8 As New calculseul
                test8.Show()

                If operation = 1 Then
                    test8.chiffre1.Text = chiffre2b
                    test8.chiffre2.Text = chiffre1h
                    test8.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' With chiffre2b = 2 and chiffre1h = 3, subtraction shows 3 - 2.
                        If chiffre2b > chiffre1h Then
                            test8.chiffre1.Text = chiffre2b
                            test8.chiffre2.Text = chiffre1h
                        Else
                            test8.chiffre1.Text = chiffre1h
                            test8.chiffre2.Text = chiffre2b
                        End If
                        test8.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                test8.chiffre1.Text = chiffre2b
                                test8.chiffre2.Text = chiffre1h
                            Else
                                test8.chiffre1.Text = chiffre1h
                                test8.chiffre2.Text = chiffre2b
                            End If
                            test8.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    test8.chiffre1.Text = chiffre2b
                                    test8.chiffre2.Text = chiffre1h
                                Else
                                    test8.chiffre1.Text = chiffre1h
                                    test8.chiffre2.Text = chiffre2b
                                End If
                                test8.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row is filled only when the left-hand neighbour matched in this pass.
                If trd3 = 1 Then


                    If operation = 1 Then
                        test8.chiffre3.Text = chiffre3d
                        test8.chiffre4.Text = chiffre1g
                        test8.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                test8.chiffre3.Text = chiffre3d
                                test8.chiffre4.Text = chiffre1g
                            Else
                                test8.chiffre3.Text = chiffre1g
                                test8.chiffre4.Text = chiffre3d
                            End If
                            test8.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    test8.chiffre3.Text = chiffre3d
                                    test8.chiffre4.Text = chiffre1g
                                Else
                                    test8.chiffre3.Text = chiffre1g
                                    test8.chiffre4.Text = chiffre3d
                                End If
                                test8.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    ' Division puts the larger value first, so chiffre3d = 14
                                    ' against chiffre1g = 7 shows 14 : 7.
                                    If chiffre3d > chiffre1g Then
                                        test8.chiffre3.Text = chiffre3d
                                        test8.chiffre4.Text = chiffre1g
                                    Else
                                        test8.chiffre3.Text = chiffre1g
                                        test8.chiffre4.Text = chiffre3d
                                    End If
                                    test8.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row uses the right-hand neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then
                        test8.chiffre5.Text = chiffre4g
                        test8.chiffre6.Text = chiffre1d
                        test8.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' With chiffre4g = 7 and chiffre1d = 7 the tie puts chiffre1d first,
                            ' which shows the same numbers either way.
                            If chiffre4g > chiffre1d Then
                                test8.chiffre5.Text = chiffre4g
                                test8.chiffre6.Text = chiffre1d
                            Else
                                test8.chiffre5.Text = chiffre1d
                                test8.chiffre6.Text = chiffre4g
                            End If
                            test8.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    test8.chiffre5.Text = chiffre4g
                                    test8.chiffre6.Text = chiffre1d
                                Else
                                    test8.chiffre5.Text = chiffre1d
                                    test8.chiffre6.Text = chiffre4g
                                End If
                                test8.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        test8.chiffre5.Text = chiffre4g
                                        test8.chiffre6.Text = chiffre1d
                                    Else
                                        test8.chiffre5.Text = chiffre1d
                                        test8.chiffre6.Text = chiffre4g
                                    End If
                                    test8.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If

                ' Rows that were not matched are blanked and their answer boxes disabled, as in
                ' the other passes.
                If trd3 = 0 Then
                    test8.chiffre3.Text = "/"
                    test8.chiffre4.Text = "/"
                    test8.resultat2.Text = "/"
                    test8.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    test8.chiffre5.Text = "/"
                    test8.chiffre6.Text = "/"
                    test8.resultat3.Text = "/"
                    test8.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    test8.total.Text = "/"
                    test8.total.Enabled = False
                End If

                ' The multiplier labels are added only for rows that were filled.
                If chiffremultiple = 1 Then
                    test8.m1.Text = nombrechiffre & " x"
                    test8.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test8.m3.Text = nombrechiffre & " x"
                        test8.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test8.m5.Text = nombrechiffre & " x"
                        test8.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no pass snapped the piece, it goes back to triangle42_1's position. Drops rejected
        ' by an early exit never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_2.Top = triangle42_1.Top
            triangle42_2.Left = triangle42_1.Left
        End If

        ' Any successful pass raises compteurtriangle by one and shows it in compteur. A drop
        ' undone by an early exit is not counted, even if trg1, trg2 or trg3 was already set.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
