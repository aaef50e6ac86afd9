' Decides where a released triangle58_4 ends up on Panel1 and, when it comes to rest against
' placed pieces, opens a calculseul form with up to three arithmetic rows built from the numbers
' on the touching sides. For each candidate piece it writes a key into couleur1, calls
' couleur_triangle() and reads couleur to accept or refuse the contact. It then writes a key into
' chiffre, calls chiffrage() and reads chiffred, chiffreg or chiffreb to get that neighbour's
' number. Form-level fields such as trg1 to trh3, chiffre2d and mul carry results from one loop to
' the next, so the order of the blocks matters. A drop that fits no rule, or is refused, sends the
' piece back to the position of triangle58_1; a kept drop adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle58_4. A right click swaps it for triangle58_5. The placement
    ''' checks below do not run after a right release. A drop is tried against three snap rules in
    ''' fixed order: to the right of a placed piece, to its left, then below it. The first rule that
    ''' matches skips the others.
    ''' </summary>
    Private Sub triangle58_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_4.MouseUpEvent
        If e.button = vbRightButton Then
            ' The two pieces are swapped in place without copying Top or Left, so triangle58_5
            ' appears wherever it already sits. Exit Sub returns before any flag or counter is
            ' touched.
            triangle58_4.Visible = False
            triangle58_5.Visible = True
            triangle58_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a middle release leaves it as it was but still
        ' runs all the placement logic below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        'désérialisation du travail à poser sur l'ardoise
        trg1 = 0
        ' The nine flags are reset on each release. trg1, trg2 and trg3 record which snap rule
        ' fired. The trd and trh flags with the same digit record whether a second and a third
        ' neighbour were found under that rule, and they decide which rows of the form are filled
        ' or shown as "/".
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three numbers. Across all three rules, chiffre1g is paired
        ' with a placed piece 30 pixels to its left, chiffre1d with one 30 pixels to its right,
        ' and chiffre1h with one 53 pixels above it.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 1


        ' Rule 1 walks the 183 names triangle1_1 to triangle61_5, with odd suffixes 1, 3 and 5
        ' only, and scans every control of Panel1 for each name, so the work is names times
        ' controls. Even-suffix pieces are never snap targets here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a placed piece is recognised. The height test
                        ' limits snapping to drops whose Top is higher than socle1.Top minus one
                        ' triangle1_1 height; a drop at or below that line skips this rule
                        ' entirely.
                        If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest: for "triangle12_3" it gives "12_3", so couleur1 becomes
                            ' "coul12_3d". The 12 only bounds the length and is longer than any
                            ' suffix built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() runs only after couleur1 is set, and its outcome
                            ' is read from couleur, so these steps must stay in this order.
                            couleur_triangle()
                            ' There is a tolerance of 10 pixels each way around the spot 30 pixels
                            ' right of the placed piece. Example: placed piece at Left 200, Top
                            ' 100, drop at Left 236, Top 95: 236 - 230 = 6 and 95 - 100 = -5, both
                            ' within -10 to 10, so it matches; Left 245 would give 15 and fail.
                            If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left + 30) <= 10 And triangle58_4.Left - (ctrl.Left + 30) >= -10 Then 'si le triangle en mouvement est déposé sur le travail
                                ' Only couleur 3 or 4 allows contact on this side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() works on the key in chiffre, and the neighbour's
                                    ' number is read back from chiffred; it becomes the first
                                    ' operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact spot because every
                                    ' follow-up check below uses strict equality, not a tolerance.
                                    ' Disabling it marks it as placed, which is also why the
                                    ' occupied-spot check must exclude its own name.
                                    triangle58_4.Top = ctrl.Top
                                    triangle58_4.Left = ctrl.Left + 30
                                    triangle58_4.Enabled = False
                                    ' Setting trg1 keeps rules 2 and 3 from running for this
                                    ' release.
                                    trg1 = 1
                                Else
                                    ' Refused contact: the piece returns to triangle58_1's
                                    ' position and the handler ends with no form and no count.
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second neighbour under rule 1 is a placed piece with the same Top and exactly 30
        ' pixels more Left. Example: snapped at Left 230, only a piece at Left 260 qualifies. Its
        ' "g" key must give couleur 1, 2, 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle58_4.Left + 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then 'si le triangle en mouvement est déposé sur le travail
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for row 2, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Refusing after the snap undoes it: the piece goes home
                                        ' and is enabled again, because rule 1 has already
                                        ' disabled it.
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        triangle58_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour under rule 1 is a placed piece at the same Left and exactly 53
        ' pixels higher. Example: snapped at Top 153, only a piece at Top 100 qualifies. Its "b"
        ' key must give couleur 2 or 4, and its number goes to chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then 'si le triangle en mouvement est déposé sur le travail
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        triangle58_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' This occupied-spot check runs over even suffixes 2, 4 and 6: a placed piece at exactly
        ' the same Top and Left makes the drop fail. Since triangle58_4 itself has an even suffix
        ' and may now be disabled, its own name is excluded. The check runs even when rule 1 did
        ' not fire, so an exact landing on such a piece ends the handler before rules 2 and 3 are
        ' tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                triangle58_4.Enabled = True
                                triangle58_4.Top = triangle58_1.Top
                                triangle58_4.Left = triangle58_1.Left
                                triangle58_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Rule 1 matched and passed every check, so a new calculseul form is shown. Row 1 always
        ' pairs chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim case1d As New calculseul
            case1d.Show()
            ' operation picks the sign and operand order. 1 gives "+" with the neighbour's number
            ' first; 2 and 4 give "-" and ":" with the larger number first; 3 gives "x" in random
            ' order. The numbers are written into Text fields by implicit conversion.
            If operation = 1 Then
                case1d.chiffre1.Text = chiffre2d
                case1d.chiffre2.Text = chiffre1g
                case1d.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example with operation 2, chiffre2d = 3 and chiffre1g = 8: 3 > 8 is false, so
                ' the row reads 8 - 3. On a tie the Else branch runs, which yields the same text.
                If chiffre2d > chiffre1g Then
                    case1d.chiffre1.Text = chiffre2d
                    case1d.chiffre2.Text = chiffre1g
                Else
                    case1d.chiffre1.Text = chiffre1g
                    case1d.chiffre2.Text = chiffre2d
                End If
                case1d.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2, each about half the time; 1 puts the neighbour's
                ' number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    case1d.chiffre1.Text = chiffre2d
                    case1d.chiffre2.Text = chiffre1g
                Else
                    case1d.chiffre1.Text = chiffre1g
                    case1d.chiffre2.Text = chiffre2d
                End If
                case1d.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    case1d.chiffre1.Text = chiffre2d
                    case1d.chiffre2.Text = chiffre1g
                Else
                    case1d.chiffre1.Text = chiffre1g
                    case1d.chiffre2.Text = chiffre2d
                End If
                case1d.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the second neighbour was found, pairing chiffre3g with
            ' chiffre1d by the same sign and order rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    case1d.chiffre3.Text = chiffre3g
                    case1d.chiffre4.Text = chiffre1d
                    case1d.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        case1d.chiffre3.Text = chiffre3g
                        case1d.chiffre4.Text = chiffre1d
                    Else
                        case1d.chiffre3.Text = chiffre1d
                        case1d.chiffre4.Text = chiffre3g
                    End If
                    case1d.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own mul, so with operation 3 the rows can come out in
                    ' different orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        case1d.chiffre3.Text = chiffre3g
                        case1d.chiffre4.Text = chiffre1d
                    Else
                        case1d.chiffre3.Text = chiffre1d
                        case1d.chiffre4.Text = chiffre3g
                    End If
                    case1d.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        case1d.chiffre3.Text = chiffre3g
                        case1d.chiffre4.Text = chiffre1d
                    Else
                        case1d.chiffre3.Text = chiffre1d
                        case1d.chiffre4.Text = chiffre3g
                    End If
                    case1d.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only if the neighbour above was found, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    case1d.chiffre5.Text = chiffre4b
                    case1d.chiffre6.Text = chiffre1h
                    case1d.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        case1d.chiffre5.Text = chiffre4b
                        case1d.chiffre6.Text = chiffre1h
                    Else
                        case1d.chiffre5.Text = chiffre1h
                        case1d.chiffre6.Text = chiffre4b
                    End If
                    case1d.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        case1d.chiffre5.Text = chiffre4b
                        case1d.chiffre6.Text = chiffre1h
                    Else
                        case1d.chiffre5.Text = chiffre1h
                        case1d.chiffre6.Text = chiffre4b
                    End If
                    case1d.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        case1d.chiffre5.Text = chiffre4b
                        case1d.chiffre6.Text = chiffre1h
                    Else
                        case1d.chiffre5.Text = chiffre1h
                        case1d.chiffre6.Text = chiffre4b
                    End If
                    case1d.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" and their result box is disabled so it can't take
            ' input.
            If trd1 = 0 Then
                case1d.chiffre3.Text = "/"
                case1d.chiffre4.Text = "/"
                case1d.resultat2.Text = "/"
                case1d.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                case1d.chiffre5.Text = "/"
                case1d.chiffre6.Text = "/"
                case1d.resultat3.Text = "/"
                case1d.resultat3.Enabled = False
            End If

            ' With both extra rows empty, the total box is disabled too, and only row 1 remains to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                case1d.total.Text = "/"
                case1d.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets the text nombrechiffre followed by "
            ' x" on both operands. Rows 2 and 3 get it only if their neighbour exists, matching
            ' the "/" rows above.
            If chiffremultiple = 1 Then
                case1d.m1.Text = nombrechiffre & " x"
                case1d.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    case1d.m3.Text = nombrechiffre & " x"
                    case1d.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    case1d.m5.Text = nombrechiffre & " x"
                    case1d.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Rule 2 is tried only when rule 1 did not fire: the piece must land within 10 pixels of
        ' the spot 30 pixels left of a placed piece. Example: placed piece at Left 200, Top 100,
        ' drop at Left 165, Top 104: 165 - 170 = -5 and 104 - 100 = 4 both fit, so it snaps to
        ' Left 170, Top 100.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-piece and height conditions apply as in rule 1.
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left - 30) <= 10 And triangle58_4.Left - (ctrl.Left - 30) >= -10 Then 'si le triangle en mouvement est déposé sur le travail
                                    ' On this side the placed piece's "g" key is read, and couleur
                                    ' 1 to 4 are all accepted; any other value sends the piece
                                    ' home and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_4.Top = ctrl.Top
                                        triangle58_4.Left = ctrl.Left - 30
                                        triangle58_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'dispose du triangle au centre
            If trg2 = 1 Then
                ' The second neighbour under rule 2 is a placed piece with the same Top and
                ' exactly 30 pixels less Left, whose "d" key must give couleur 3 or 4. Example:
                ' snapped at Left 170, only a piece at Left 140 qualifies.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then 'si le triangle en mouvement est déposé sur le travail
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            ' This restores the piece that rule 2 has already
                                            ' disabled.
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third neighbour under rule 2 is exactly 53 pixels higher at the same Left, with
            ' a "b" key giving couleur 2 or 4; it is the same test as under rule 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then 'si le triangle en mouvement est déposé sur le travail
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupied-spot check repeats here because this branch has moved the piece to a
            ' new snapped position since the earlier check.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then 'pas besoin car j'ai passé le triangle à happer sur le truc en vert ou rouge
                'finally qd toutes les vérifs sont ok alors on prépare l'envoi du 5eme triangle
                Dim case2g As New calculseul
                ' This form mirrors the rule 1 form with the sides swapped: row 1 pairs chiffre2g
                ' with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b
                ' with chiffre1h.
                case2g.Show()
                If operation = 1 Then
                    case2g.chiffre1.Text = chiffre2g
                    case2g.chiffre2.Text = chiffre1d
                    case2g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction: for example, chiffre2g = 5 and chiffre1d = 1
                    ' gives 5 - 1.
                    If chiffre2g > chiffre1d Then
                        case2g.chiffre1.Text = chiffre2g
                        case2g.chiffre2.Text = chiffre1d
                    Else
                        case2g.chiffre1.Text = chiffre1d
                        case2g.chiffre2.Text = chiffre2g
                    End If
                    case2g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        case2g.chiffre1.Text = chiffre2g
                        case2g.chiffre2.Text = chiffre1d
                    Else
                        case2g.chiffre1.Text = chiffre1d
                        case2g.chiffre2.Text = chiffre2g
                    End If
                    case2g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        case2g.chiffre1.Text = chiffre2g
                        case2g.chiffre2.Text = chiffre1d
                    Else
                        case2g.chiffre1.Text = chiffre1d
                        case2g.chiffre2.Text = chiffre2g
                    End If
                    case2g.signe1.Text = ":"
                End If


                ' Row 2 is filled only when the neighbour 30 pixels to the left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        case2g.chiffre3.Text = chiffre3d
                        case2g.chiffre4.Text = chiffre1g
                        case2g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            case2g.chiffre3.Text = chiffre3d
                            case2g.chiffre4.Text = chiffre1g
                        Else
                            case2g.chiffre3.Text = chiffre1g
                            case2g.chiffre4.Text = chiffre3d
                        End If
                        case2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            case2g.chiffre3.Text = chiffre3d
                            case2g.chiffre4.Text = chiffre1g
                        Else
                            case2g.chiffre3.Text = chiffre1g
                            case2g.chiffre4.Text = chiffre3d
                        End If
                        case2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            case2g.chiffre3.Text = chiffre3d
                            case2g.chiffre4.Text = chiffre1g
                        Else
                            case2g.chiffre3.Text = chiffre1g
                            case2g.chiffre4.Text = chiffre3d
                        End If
                        case2g.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the neighbour above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        case2g.chiffre5.Text = chiffre4b
                        case2g.chiffre6.Text = chiffre1h
                        case2g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            case2g.chiffre5.Text = chiffre4b
                            case2g.chiffre6.Text = chiffre1h
                        Else
                            case2g.chiffre5.Text = chiffre1h
                            case2g.chiffre6.Text = chiffre4b
                        End If
                        case2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            case2g.chiffre5.Text = chiffre4b
                            case2g.chiffre6.Text = chiffre1h
                        Else
                            case2g.chiffre5.Text = chiffre1h
                            case2g.chiffre6.Text = chiffre4b
                        End If
                        case2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            case2g.chiffre5.Text = chiffre4b
                            case2g.chiffre6.Text = chiffre1h
                        Else
                            case2g.chiffre5.Text = chiffre1h
                            case2g.chiffre6.Text = chiffre4b
                        End If
                        case2g.signe3.Text = ":"
                    End If
                End If

                ' Placeholder rows work as in the rule 1 form.
                If trd2 = 0 Then
                    case2g.chiffre3.Text = "/"
                    case2g.chiffre4.Text = "/"
                    case2g.resultat2.Text = "/"
                    case2g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    case2g.chiffre5.Text = "/"
                    case2g.chiffre6.Text = "/"
                    case2g.resultat3.Text = "/"
                    case2g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    case2g.total.Text = "/"
                    case2g.total.Enabled = False
                End If

                ' The same label rule applies as in the rule 1 form.
                If chiffremultiple = 1 Then
                    case2g.m1.Text = nombrechiffre & " x"
                    case2g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        case2g.m3.Text = nombrechiffre & " x"
                        case2g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        case2g.m5.Text = nombrechiffre & " x"
                        case2g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''' C'est maintenant que cela se passe
        If trg1 = 0 And trg2 = 0 Then
            ' Rule 3 is tried only when neither side rule fired: the piece must land within 10
            ' pixels of the spot 53 pixels below a placed piece at the same Left. Example: placed
            ' piece at Left 200, Top 100, drop at Left 195, Top 160: 160 - 100 - 53 = 7 and 195 -
            ' 200 = -5 both fit, so it snaps to Top 153, Left 200.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle58_4.Top - ctrl.Top - 53 <= 10 And triangle58_4.Top - ctrl.Top - 53 >= -10 And triangle58_4.Left - ctrl.Left <= 10 And triangle58_4.Left - ctrl.Left >= -10 Then 'si le triangle en mouvement est déposé sur le travail
                                    ' Contact from below needs the placed piece's "b" key to give
                                    ' couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle58_4.Top = ctrl.Top + 53
                                        triangle58_4.Left = ctrl.Left
                                        triangle58_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'dispose du triangle au centre
            If trg3 = 1 Then
                ' The second neighbour under rule 3 is a placed piece with the same Top and
                ' exactly 30 pixels less Left, whose "d" key must give couleur 3 or 4; its number
                ' goes to chiffre3d for row 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then 'si le triangle en mouvement est déposé sur le travail
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third neighbour under rule 3 is on the right, not above: same Top, exactly 30
            ' pixels more Left, with a "g" key giving couleur 1 to 4. Its number goes to
            ' chiffre4g, so row 3 here holds a side pair, unlike under rules 1 and 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_4.Left + 30 = ctrl3.Left And triangle58_4.Top = ctrl3.Top Then 'si le triangle en mouvement est déposé sur le travail
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupied-spot check runs once more for the rule 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim case3b As New calculseul
                ' The rows for rule 3 are: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
                ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
                case3b.Show()
                If operation = 1 Then
                    case3b.chiffre1.Text = chiffre2b
                    case3b.chiffre2.Text = chiffre1h
                    case3b.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        case3b.chiffre1.Text = chiffre2b
                        case3b.chiffre2.Text = chiffre1h
                    Else
                        case3b.chiffre1.Text = chiffre1h
                        case3b.chiffre2.Text = chiffre2b
                    End If
                    case3b.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        case3b.chiffre1.Text = chiffre2b
                        case3b.chiffre2.Text = chiffre1h
                    Else
                        case3b.chiffre1.Text = chiffre1h
                        case3b.chiffre2.Text = chiffre2b
                    End If
                    case3b.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        case3b.chiffre1.Text = chiffre2b
                        case3b.chiffre2.Text = chiffre1h
                    Else
                        case3b.chiffre1.Text = chiffre1h
                        case3b.chiffre2.Text = chiffre2b
                    End If
                    case3b.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        case3b.chiffre3.Text = chiffre3d
                        case3b.chiffre4.Text = chiffre1g
                        case3b.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            case3b.chiffre3.Text = chiffre3d
                            case3b.chiffre4.Text = chiffre1g
                        Else
                            case3b.chiffre3.Text = chiffre1g
                            case3b.chiffre4.Text = chiffre3d
                        End If
                        case3b.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            case3b.chiffre3.Text = chiffre3d
                            case3b.chiffre4.Text = chiffre1g
                        Else
                            case3b.chiffre3.Text = chiffre1g
                            case3b.chiffre4.Text = chiffre3d
                        End If
                        case3b.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            case3b.chiffre3.Text = chiffre3d
                            case3b.chiffre4.Text = chiffre1g
                        Else
                            case3b.chiffre3.Text = chiffre1g
                            case3b.chiffre4.Text = chiffre3d
                        End If
                        case3b.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        case3b.chiffre5.Text = chiffre4g
                        case3b.chiffre6.Text = chiffre1d
                        case3b.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example with operation 4, chiffre4g = 2 and chiffre1d = 1: 2 > 1 holds,
                        ' so the row reads 2 : 1.
                        If chiffre4g > chiffre1d Then
                            case3b.chiffre5.Text = chiffre4g
                            case3b.chiffre6.Text = chiffre1d
                        Else
                            case3b.chiffre5.Text = chiffre1d
                            case3b.chiffre6.Text = chiffre4g
                        End If
                        case3b.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            case3b.chiffre5.Text = chiffre4g
                            case3b.chiffre6.Text = chiffre1d
                        Else
                            case3b.chiffre5.Text = chiffre1d
                            case3b.chiffre6.Text = chiffre4g
                        End If
                        case3b.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            case3b.chiffre5.Text = chiffre4g
                            case3b.chiffre6.Text = chiffre1d
                        Else
                            case3b.chiffre5.Text = chiffre1d
                            case3b.chiffre6.Text = chiffre4g
                        End If
                        case3b.signe3.Text = ":"
                    End If
                End If
                ' Placeholders work as in the other forms.
                If trd3 = 0 Then
                    case3b.chiffre3.Text = "/"
                    case3b.chiffre4.Text = "/"
                    case3b.resultat2.Text = "/"
                    case3b.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    case3b.chiffre5.Text = "/"
                    case3b.chiffre6.Text = "/"
                    case3b.resultat3.Text = "/"
                    case3b.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    case3b.total.Text = "/"
                    case3b.total.Enabled = False
                End If
                ' The label rule is the same as in the other forms.
                If chiffremultiple = 1 Then
                    case3b.m1.Text = nombrechiffre & " x"
                    case3b.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        case3b.m3.Text = nombrechiffre & " x"
                        case3b.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        case3b.m5.Text = nombrechiffre & " x"
                        case3b.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This point is reached only when no rule fired and no check ended the handler, so the
        ' piece goes back to triangle58_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_4.Top = triangle58_1.Top
            triangle58_4.Left = triangle58_1.Left
        End If
        ' Any rule that fired is counted once. Each refusal leaves through Exit Sub before this
        ' point, so refusals never reach the counter. compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
