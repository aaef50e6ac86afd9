' Handles the drop of triangle33_6 on Panel1. On release it tries to attach the piece to an
' already placed odd-numbered triangle in one of three ways: to that triangle's right, then to its
' left, then beneath it. It stops at the first way that succeeds. A way is accepted only when
' couleur_triangle reports an allowed colour code for the touching edge; chiffrage then supplies
' that edge's value through shared chiffre fields, and two more neighbours at exact offsets are
' checked the same way. A colour mismatch, or a slot already held by another placed even-numbered
' piece, sends the piece back to triangle33_1's position. On success a new calculseul window gets
' one to three operations, each pairing a neighbour's value with this piece's own value, Timer2
' starts and the compteur count rises by one.
Partial Public Class seul
    ''' <summary>
    ''' Runs on every button release over triangle33_6. It passes no parameters to couleur_triangle
    ''' or chiffrage; they work through shared fields: couleur1 in and couleur out for colours,
    ''' chiffre in and chiffreg, chiffred or chiffreb out for values. The flags, operand fields and
    ''' settings it reads (operation, chiffremultiple, nombrechiffre) are shared form state as well.
    ''' </summary>
    Private Sub triangle33_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_6.MouseUpEvent
        ' The right button hands over to triangle33_1 and brings it to the front. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            triangle33_6.Visible = False
            triangle33_1.Visible = True
            triangle33_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' runs the placement logic below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is cleared on each release. trg1, trg2 and trg3 record which attachment way
        ' succeeded. trd and trh record whether the second and third neighbour were found for that
        ' way. The later blocks branch on them, so values left over from a previous drop would
        ' open the wrong phases and fill rows that have no neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values. chiffre1g is paired with the d value of a
        ' neighbour on its left, chiffre1d with the g value of a neighbour on its right, and
        ' chiffre1h with the b value of the triangle above it.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 6
        ' Phase one walks every odd-numbered name (rows 1 to 61, suffix 1, 3 or 5) and finds the
        ' matching control by comparing Name over the whole Panel1.Controls collection. Each name
        ' costs one full pass, and names with no control are simply never matched.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False is how the code recognises a piece already fixed on the
                        ' board, so only such pieces can serve as anchors. The Top test allows
                        ' attachment only while triangle33_6 is at least one triangle height above
                        ' socle1's top.
                        If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 becomes "coul12_3d". couleur_triangle is called for
                            ' every placed odd triangle before the position test, so couleur
                            ' always belongs to the control under test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted within 10 pixels, both ways, of the spot 30
                            ' pixels right of the anchor. Example: an anchor at Top 100, Left 200
                            ' and a drop at Top 106, Left 222 give differences of 6 and -8, both
                            ' within range, so the piece snaps to Top 100, Left 230.
                            If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left + 30) <= 10 And triangle33_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have colour 1 or 4. Any other colour
                                ' ends the handler at once, so no window opens and the counter
                                ' stays as it was.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name left in chiffre and returns the
                                    ' edge value in chiffred. The value is kept in chiffre2d for
                                    ' the first operation row, because chiffre is reassigned by
                                    ' the later lookups.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is needed because the following
                                    ' neighbour tests use exact equality. Disabling the piece
                                    ' marks it as placed, which is why the occupancy scan below
                                    ' must leave triangle33_6 out by name.
                                    triangle33_6.Top = ctrl.Top
                                    triangle33_6.Left = ctrl.Left + 30
                                    triangle33_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece returns to triangle33_1's
                                    ' position and the rest of the handler, including the
                                    ' occupancy check and the counter, is skipped.
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Second neighbour for phase one. With the piece now at exact coordinates, a placed odd
        ' triangle exactly 30 pixels to its right must show a g edge of colour 2 or 4. In the
        ' example that is Left 260, Top 100. If no such triangle exists, trd1 stays 0 and the drop
        ' still counts.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Unlike the first test there is no 10-pixel tolerance here; only
                                ' a triangle already sitting on the grid offset qualifies.
                                If triangle33_6.Left + 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A wrong colour here undoes the snap. Enabled is set back
                                        ' to True because the piece was disabled when it snapped,
                                        ' and leaving it disabled would make it look placed.
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next
        End If
        ' Third neighbour for phase one: a placed odd triangle exactly 53 pixels higher, at the
        ' same Left, whose b edge has colour 3 or 4. In the example that is Top 47, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The 53-pixel vertical step and the 30-pixel horizontal step are
                                ' the grid offsets used for every neighbour test in this handler.
                                If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        triangle33_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Occupancy check over even-numbered pieces (suffix 2, 4 or 6). If another placed piece is
        ' at exactly the same Top and Left, the drop is undone. It runs even when trg1 is 0, and
        ' its Exit Sub then also skips phases two and three.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Without the Name exclusion, the snapped piece, now disabled, would
                            ' match its own position and every successful drop would be rejected.
                            If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                triangle33_6.Enabled = True
                                triangle33_6.Top = triangle33_1.Top
                                triangle33_6.Left = triangle33_1.Left
                                triangle33_6.Enabled = True

                                Exit Sub

                            End If


                        End If


                    End If
                Next
            Next

        Next
        ' Builds a new calculseul window for each successful phase-one drop, then sets Timer2 and
        ' valide. Row one always uses the anchor's value; rows two and three depend on trd1 and
        ' trh1.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For addition
            ' the neighbour's value always comes first.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d 4 and chiffre1g
                ' 9 show 9 - 4, so the difference is never negative. On a tie the Else branch puts
                ' this piece's value first, which reads the same.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd is below 1. For example, 0.7 gives 2.4, which becomes 2, so the order of the
                ' factors is a coin toss.
                Randomize()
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
                ' Division follows the same larger-first rule as subtraction, so the left operand
                ' is never the smaller one.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = ":"

            End If

            ' Row two is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g value with chiffre1d.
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
                    ' Each multiplication row reseeds and draws its own order, so the rows of one
                    ' exercise can differ in order.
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

            ' Row three uses the b value of the triangle above, paired with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" and their answer box is disabled, so the window
            ' only asks about edges that actually touch.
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

            ' The total box is disabled only when both extra rows are empty; a single-row exercise
            ' has nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each used row get nombrechiffre
            ' followed by " x". Labels of unused rows keep whatever they had.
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

        ' Phase two, tried only when phase one found no anchor. The piece must sit 30 pixels left
        ' of a placed odd triangle, and that triangle's g edge must have colour 2 or 4.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Top 100, Left 200 gives a target of Left
                                ' 170. A drop at Top 95, Left 175 differs by -5 and 5, so the
                                ' piece snaps to Top 100, Left 170.
                                If triangle33_6.Top - ctrl.Top <= 10 And triangle33_6.Top - ctrl.Top >= -10 And triangle33_6.Left - (ctrl.Left - 30) <= 10 And triangle33_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_6.Top = ctrl.Top
                                        triangle33_6.Left = ctrl.Left - 30
                                        triangle33_6.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 only in this phase.
                                        gauche = 1

                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' The second neighbour for phase two lies exactly 30 pixels to the left, and its d
            ' edge must have colour 1 or 4. Its value goes to chiffre3d and is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact comparison relies on the snap above, which left
                                    ' the piece on the grid.
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left

                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If


            ' The third neighbour test matches phase one's: 53 pixels higher, same Left, colour 3
            ' or 4. It writes the same chiffre4b field, but only one phase reaches a window per
            ' drop.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle33_6.Top - 53 = ctrl3.Top And triangle33_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The occupancy check is repeated for the position phase two snapped to. Its Exit Sub
            ' also prevents phase three and the counter.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' The phase-two window pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h, using the same sign and ordering rules as phase one.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first, as in phase one. Example: chiffre2g 7 and chiffre1d 9 give 9 -
                    ' 7.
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
                ' Row two here uses the left neighbour's d value, the mirror of phase one's right
                ' neighbour.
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
                ' Row three is again the triangle above, with the same fields as in phase one.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h

                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b

                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h

                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b

                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h

                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b

                        End If

                        calculseul.signe3.Text = ":"

                    End If


                End If

                ' Unused rows are marked "/" and disabled, exactly as in phase one.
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
                ' The nombrechiffre prefix is applied only to rows that were filled.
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
        ' Phase three, tried only when phases one and two both failed. The piece must sit beneath
        ' an anchor: within 10 pixels of Top ctrl.Top + 53 and of the same Left, with the anchor's
        ' b edge coloured 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle33_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and -5, both within range, so
                                ' the piece snaps to Top 153, Left 200.
                                If triangle33_6.Top - ctrl.Top - 53 <= 10 And triangle33_6.Top - ctrl.Top - 53 >= -10 And triangle33_6.Left - ctrl.Left <= 10 And triangle33_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle33_6.Top = ctrl.Top + 53
                                        triangle33_6.Left = ctrl.Left
                                        triangle33_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle33_6.Top = triangle33_1.Top
                                        triangle33_6.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' The second neighbour for phase three lies exactly 30 pixels to the left, and its d
            ' edge must have colour 1 or 4. Its value is stored in chiffre3d, the same field phase
            ' two uses.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_6.Left - 30 = ctrl2.Left And triangle33_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If


            ' The third neighbour for phase three lies exactly 30 pixels to the right, and its g
            ' edge must have colour 2 or 4. Its value goes to chiffre4g and is paired with
            ' chiffre1d, not with chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle33_6.Left + 30 = ctrl3.Left And triangle33_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_6.Top = triangle33_1.Top
                                            triangle33_6.Left = triangle33_1.Left
                                            triangle33_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Occupancy check for the position phase three snapped to, with the same
            ' self-exclusion by name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle33_6.Top = ctrl4.Top And triangle33_6.Left = ctrl4.Left And ctrl4.Name <> "triangle33_6" Then
                                    triangle33_6.Enabled = True
                                    triangle33_6.Top = triangle33_1.Top
                                    triangle33_6.Left = triangle33_1.Left
                                    triangle33_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The phase-three window pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row two is filled only when the left neighbour matched.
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

                ' Row three here comes from the right-hand neighbour, so its operands are
                ' chiffre4g and chiffre1d.
                If trh3 = 1 Then


                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"

                    End If

                End If

                ' Missing rows get "/" and disabled answer boxes, as in the other phases.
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

                ' The nombrechiffre labels follow the same per-row rule as in the other phases.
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
        ' When no phase attached the piece, it goes back to triangle33_1's position. This covers
        ' drops below the socle limit and drops too far from every anchor. Colour mismatches have
        ' already returned earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_6.Top = triangle33_1.Top
            triangle33_6.Left = triangle33_1.Left
        End If
        ' The counter rises only after a successful attachment. Every rejection path leaves
        ' through Exit Sub before reaching this point, so it counts each placed piece once per
        ' successful drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If


    End Sub


End Class
