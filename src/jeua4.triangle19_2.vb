' Handles the release of the draggable triangle19_2 piece on Panel1. A right-button release swaps
' it for triangle19_3; any other release tries to attach it to a triangle already placed. Three
' attachment modes are tried in order: to the right of a placed piece, to its left, then below it.
' Colours and numbers of touching sides are fetched through couleur_triangle and chiffrage, which
' share the form-level fields couleur1, couleur, chiffre and chiffred/chiffreg/chiffreb with this
' handler. On success a calculseul form shows up to three operations and a counter grows; on any
' refusal the piece returns to triangle19_1's spot.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placed pieces are recognised throughout by Enabled = False, which is also how this handler
    ''' marks triangle19_2 once it snaps onto a neighbour.
    ''' </summary>
    Private Sub triangle19_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_2.MouseUpEvent

        ' Button 2 is the right button and 1 the left. A right click ends the handler, so the
        ' placement checks below do not run.
        If e.button = 2 Then 'clic droit

            ' The piece is only hidden, not moved, so triangle19_2 keeps its last position while
            ' triangle19_3 becomes visible in its place.
            triangle19_2.Visible = False 'on affiche le triangle source
            triangle19_3.Visible = True
            ' Bringing triangle19_3 to the front makes it draw above the other controls that
            ' overlap it in the panel.
            triangle19_3.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then 'clic gauche
            ' Only the left button clears the shared _mouseDown flag; a release with any other
            ' button value except 2 runs the placement checks with the flag left as it was.
            _mouseDown = False
        End If 'clic gauche

        ' These nine flags are form-level, so every release must reset them or a previous drop's
        ' result would leak into this one. trg1/trg2/trg3 say which attachment mode succeeded, and
        ' the matching trd and trh say whether rows 2 and 3 of the calculation exist.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' These are the numbers on this piece's own sides. Each operation pairs one of them with
        ' the number read from the touching side of a neighbour: g with a neighbour on the right
        ' of it in the pairing, d with one on the left, h with the one above or below.
        chiffre1g = 2 'on s'assure que les chiffres soient différents a ceux du triangle source
        chiffre1d = 2
        chiffre1h = 9

        ' Only odd-numbered pieces (suffix 1, 3 or 5, rows 1 to 61) serve as anchors. The name is
        ' rebuilt each time and compared with every control in Panel1, so each candidate name
        ' costs a full pass over the panel's controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b 'la variable triangle prend les triangles nommés triangleA_B

                For Each ctrl In Panel1.Controls 'on part trouver la couleur de chaque triangle
                    If ctrl.Name = triangle Then

                        ' A neighbour counts only if it is already placed (disabled) and only
                        ' while triangle19_2's top lies higher than socle1's top minus one
                        ' triangle height. A drop lower than that skips all three modes and ends
                        ' back at triangle19_1's position.
                        If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' "triangle7_3" gives "coul7_3d". The trailing letter names the side
                            ' whose code couleur_triangle turns into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'la variable couleur prend pour valeur la valeur de triangle
                            Call couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 px right of the
                            ' neighbour. For a neighbour at Left 100, Top 200, a drop at Left 135,
                            ' Top 195 gives differences 5 and -5 and is accepted. A drop at Left
                            ' 145 (difference 15) is ignored.
                            If triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10 And triangle19_2.Left - (ctrl.Left + 30) <= 10 And triangle19_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 1 and 4 are accepted on a neighbour's d side. Any
                                ' other code inside the window rejects the whole drop at once,
                                ' even if another neighbour further on would have matched.
                                If couleur = 1 Or couleur = 4 Then 'la variable couleur contient un code sur 4 chiffres, les premiers pour la couleur, les suivants pour le nombre

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'la variable chiffre prend les 4 derniers chiffres de la variable triangle
                                    ' chiffrage is handed the same side name through chiffre, and
                                    ' the d-side number is taken from chiffred right after the
                                    ' call.
                                    Call chiffrage()           'et affecte une valeur a chaque chiffre de chaque triangle autour
                                    chiffre2d = chiffred       'on affecte une valeur à la variable chiffre2d
                                    ' The snap places the piece exactly 30 px right of the
                                    ' neighbour at its Top. The later neighbour and collision
                                    ' checks compare with = rather than a window, so they only
                                    ' work because of this exact placement.
                                    triangle19_2.Top = ctrl.Top
                                    triangle19_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle19_2 as placed for the scans below,
                                    ' which is why the collision check has to exclude it by name.
                                    triangle19_2.Enabled = False
                                    trg1 = 1 'on informe qu'un triangle droit est utilisé

                                Else
                                    ' This rejection leaves Enabled and the counter untouched, and
                                    ' no calculation form is opened.
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' With the piece fixed, a second neighbour is looked for exactly 30 px further right at
        ' the same Top. Its g side must carry code 3 or 4, and its number becomes chiffre3g for
        ' row 2.
        If trg1 = 1 Then 'le chiffre vient des potentiels triangles de droite

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' Unplaced controls are ignored here, so a loose piece lying at the
                            ' right spot neither helps nor blocks the drop.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'la variable couleur1 contient le code de la couleur//chiffre//du triangle en cours de vérification
                                Call couleur_triangle()
                                ' Exact equality is required here; the ±10 tolerance applies only
                                ' to the first, anchoring neighbour.
                                If triangle19_2.Left + 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap must also re-enable the piece,
                                        ' so it can be dragged again and is no longer counted as
                                        ' placed.
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The neighbour above must sit exactly 53 px higher at the same Left. Its b side must
        ' carry code 2 or 4, and its number becomes chiffre4b for row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' 53 px is the vertical step between rows used by all three modes:
                                ' a piece is "above" when its Top is 53 less, and "below" when 53
                                ' more.
                                If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If


        ' Even-numbered names (suffix 2, 4 or 6) are checked for a placed piece at exactly the
        ' same Top and Left. triangle19_2 itself has such a name and is now disabled, so without
        ' the name test every snap would collide with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then

                                ' A collision undoes the snap and discards the neighbour numbers
                                ' already read; no form opens and the counter does not change.
                                triangle19_2.Enabled = True
                                triangle19_2.Top = triangle19_1.Top
                                triangle19_2.Left = triangle19_1.Left
                                triangle19_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' One calculseul form opens per accepted drop. Row 1 pairs the anchor's d number with
        ' chiffre1g, row 2 the right neighbour's g number with chiffre1d, and row 3 the upper
        ' neighbour's b number with chiffre1h.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()

            If operation = 1 Then 'addition

                ' For addition the neighbour's value is always written first.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction

                ' For subtraction the larger value goes first. A neighbour value of 7 against
                ' chiffre1g 2 shows 7 - 2, while a neighbour value of 1 shows 2 - 1. The >
                ' compares whatever type the shared fields hold.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then 'multiplication
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal chance. That picks the factor order at random. Randomize reseeds
                ' from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then 'division

                ' Division follows the subtraction rule, so the first operand is never the smaller
                ' of the two.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour was confirmed; otherwise it is blanked
            ' further down.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Same larger-first rule as row 1, applied to the right neighbour's number and
                    ' chiffre1d.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If

            End If

            ' Row 3 uses the upper neighbour's number against chiffre1h, with the same
            ' per-operation ordering rules as rows 1 and 2.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If

            End If
            ' Rows without a neighbour are shown as "/" and their answer box is disabled. With
            ' neither extra row the total box is disabled too, leaving only row 1 to answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in use gets a prefix label built from
            ' nombrechiffre; for example 3 gives "3 x". Labels of rows without a neighbour are
            ' left as they were.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second mode runs only when the first did not attach. Here the piece goes 30 px left
        ' of a placed odd piece and is matched on that piece's g side, with code 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For a neighbour at Left 100 the target Left is 70. A drop at
                                ' Left 62 is 8 px off and is accepted, while one at 58 is 12 px
                                ' off and ignored.
                                If (triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10) And (triangle19_2.Left - (ctrl.Left - 30) <= 10 And triangle19_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The anchor's g number becomes row 1's first operand and
                                        ' is paired with this piece's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle19_2.Top = ctrl.Top
                                        triangle19_2.Left = ctrl.Left - 30
                                        triangle19_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this mode the second neighbour is the placed piece exactly 30 px to the left,
            ' matched on its d side with code 1 or 4; its number becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The upper neighbour is checked exactly as in the first mode: 53 px higher, same
            ' Left, b side with code 2 or 4.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If


            ' The collision check is repeated for the new position, again excluding triangle19_2
            ' by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then

                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The rows mirror the first mode with left and right swapped. Row 1 is chiffre2g with
            ' chiffre1d, row 2 is chiffre3d with chiffre1g, and row 3 is chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then 'addition

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    ' Larger value first: a g number of 4 against chiffre1d 2 shows 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    ' Same random 1-or-2 draw as in the first mode, choosing which factor is
                    ' written first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left neighbour was confirmed by trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If

                End If
                ' The same blanking rules as the first mode apply to rows 2 and 3 and to the
                ' total.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third mode runs only when neither horizontal mode attached. The piece goes 53 px
        ' below a placed odd piece and is matched on that piece's b side, with code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For a neighbour at Top 100, Left 40, a drop at Top 160, Left 45
                                ' gives 160 - 100 - 53 = 7 and 5, both within 10. The piece snaps
                                ' to Top 153, Left 40.
                                If (triangle19_2.Top - ctrl.Top - 53 <= 10 And triangle19_2.Top - ctrl.Top - 53 >= -10) And (triangle19_2.Left - ctrl.Left <= 10 And triangle19_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_2.Top = ctrl.Top + 53
                                        triangle19_2.Left = ctrl.Left
                                        triangle19_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A left neighbour exactly 30 px to the left at the same Top is matched on its d side
            ' (code 1 or 4) and gives chiffre3d for row 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this mode row 3 comes from the right neighbour (30 px right, g side, code 3 or
            ' 4), not from a piece above, because the anchor already occupies that side.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle19_2.Left + 30 = ctrl3.Left And triangle19_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same exact-position collision check as in the other modes, run after the snap
            ' below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then

                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Row 1 is the anchor's b number with chiffre1h, row 2 is chiffre3d with chiffre1g,
            ' and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then 'addition

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    ' Larger value first, so an anchor number of 3 against chiffre1h 9 shows 9 -
                    ' 3.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then 'division

                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"
                End If


                ' Row 2 is filled from the left neighbour only when trd3 confirmed it.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If

                End If

                ' Row 3 pairs the right neighbour's g number with this piece's chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If

                End If

                ' Blank rows and the total as in the other modes, so the form only asks for the
                ' operations that have a neighbour.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' When no mode attached (no window matched, or the drop was too low), the piece returns to
        ' triangle19_1's spot and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_2.Top = triangle19_1.Top
            triangle19_2.Left = triangle19_1.Left
        End If

        ' Every rejection path leaves through an early Exit Sub, so the counter grows only for a
        ' drop that attached without collision. The increment is exactly one even when rows 2 and
        ' 3 were also filled.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'Si au moins un triangle est disponible

            ' The running count is written into the compteur label as text after each accepted
            ' drop.
            compteurtriangle = compteurtriangle + 1 'On calcule le compteur
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
