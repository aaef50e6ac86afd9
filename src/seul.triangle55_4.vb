' Handles the release of the draggable triangle55_4 piece over Panel1. A left-button drop tries to
' snap it beside a triangle already placed, checks that the touching edges carry accepted colour
' codes, and then opens a calculseul window with one arithmetic pair per touching edge. Three
' searches run in a fixed order: a placed triangle on the piece's left, then on its right, then
' above it. Each later search runs only if the earlier ones found no anchor. The searches share
' class-level state with couleur_triangle and chiffrage through couleur1/couleur and
' chiffre/chiffred/chiffreg/chiffreb, and they record their findings in the trg/trd/trh flags that
' decide which window rows are filled. A drop with no anchor, a refused colour or an overlap sends
' the piece back to triangle55_1's position, and a successful one increments compteurtriangle.
Partial Public Class seul
    ''' <summary>
    ''' Runs on every mouse release over triangle55_4, whatever the button, but e.button is compared
    ''' only with 1 and 2. Every test below uses the piece's current Top and Left, which is wherever
    ''' the drag left it.
    ''' </summary>
    Private Sub triangle55_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_4.MouseUpEvent
        ' Button 2 (right) hides this control and shows triangle55_5 in front of the others. The
        ' drop check below does not run for triangle55_4.
        If e.button = 2 Then
            Me.triangle55_4.Visible = False
            Me.triangle55_5.Visible = True
            Me.triangle55_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button value other than 1 or 2 still falls through
        ' to the drop check below without touching that field.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are not declared in this method, so they keep their values between calls.
        ' Clearing them first stops an earlier drop's matches from filling rows of the new window.
        ' Group 1 belongs to the search with the anchor on the piece's left, group 2 to the anchor
        ' on its right, and group 3 to the anchor above it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '################################################################################### calcul à gauche droite
        chiffre1g = 8
        ' These are the piece's own numbers, set on each drop. chiffre1g (8) is paired with
        ' whatever touches its left edge, chiffre1d (1) with its right edge, and chiffre1h (5)
        ' with the b number of the triangle touching it vertically. For example, a left anchor
        ' whose d number is 3 gives the pair 3 and 8.
        chiffre1d = 1
        chiffre1h = 5
        '################################################################################# lecture des cases et démarrage du calcul
        'cases gauches
        For a = 1 To 61
            ' Step 2 gives b = 1, 3, 5, so only odd-suffix triangles can act as anchors or
            ' neighbours, and triangle55_4 (suffix 4) is never picked up here. With a over 61
            ' values, 183 names are tried, and each name walks every control in Panel1.
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 3 build "triangle12_3", which must then equal a control
                ' name exactly.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' The lookup is a linear scan by name, so a name with no matching control is
                ' simply skipped without error.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a triangle already fixed in place, and the piece
                        ' gets the same state when it snaps. The second test requires the piece to
                        ' be higher than one triangle height above socle1. With socle1.Top at 500
                        ' and a height of 53, only Top < 447 qualifies, so a piece dropped lower
                        ' is never snapped by this search.
                        If ctrl.Enabled = False And Me.triangle55_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                            ' Mid$ from position 9 drops the eight characters of "triangle", and
                            ' the length 12 only needs to reach the end of the name.
                            ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d", the d
                            ' side of that anchor.
                            couleur1 = "coul" + Mid$(triangle, 9, 12) + "d"
                            ' Nothing in this method assigns couleur, yet it is tested right after
                            ' this call. So couleur1 must be set before the call, and couleur is
                            ' read only after it.
                            couleur_triangle()

                            ' The piece must lie within 10 pixels, boundaries included, of the
                            ' spot 30 pixels right of the anchor in both directions. Example: an
                            ' anchor at Left 200, Top 100 and a piece at Left 236, Top 95 give 6
                            ' and -5, both inside, so the piece snaps to Left 230, Top 100.
                            If Me.triangle55_4.Top - ctrl.Top <= 10 And Me.triangle55_4.Top - ctrl.Top >= -10 And Me.triangle55_4.Left - (ctrl.Left + 30) <= 10 And Me.triangle55_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side only colour codes 3 and 4 are accepted. Any other
                                ' code on a nearby anchor rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    'bleu vert
                                    chiffre = "coul" + Mid$(triangle, 9, 12) + "d"
                                    ' This works like the colour lookup: chiffre is set first and
                                    ' chiffred is read after the call. The anchor's d-side number
                                    ' thus lands in chiffre2d, which row 1 of the window uses.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'objet
                                    'bleu vert
                                    Me.triangle55_4.Top = ctrl.Top
                                    Me.triangle55_4.Left = ctrl.Left + 30
                                    ' The piece is disabled as placed, the same state the scans
                                    ' test on other triangles.
                                    Me.triangle55_4.Enabled = False
                                    ' The loops continue after a match. If a second anchor also
                                    ' qualifies, its number overwrites chiffre2d and the piece
                                    ' moves onto that anchor instead.
                                    trg1 = 1

                                Else

                                    ' A refused colour sends the piece back to triangle55_1's
                                    ' position. Exit Sub then skips every later search, the window
                                    ' and the counter.
                                    Me.triangle55_4.Top = Me.triangle55_1.Top
                                    Me.triangle55_4.Left = Me.triangle55_1.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '######################################################################################### test triangle gauche haut ou avant pour la droite
        If trg1 = 1 Then
            ' This check runs only after a left anchor. A placed triangle exactly 30 pixels to the
            ' right on the same Top touches the piece's right edge, so its g number is paired with
            ' chiffre1d.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side of the candidate is read here because that side faces
                                ' the piece.
                                couleur1 = "coul" + Mid$(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                ' Exact equality works because the piece has just been snapped
                                ' onto exact coordinates.
                                If Me.triangle55_4.Left + 30 = ctrl2.Left And Me.triangle55_4.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted on a g side. Any other code
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg is read after chiffrage(), the same way as
                                        ' chiffred above, and chiffre3g feeds row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'objet
                                        Me.triangle55_4.Top = Me.triangle55_1.Top
                                        ' The snap had disabled the piece, so this rejection
                                        ' restores Enabled = True along with the start position,
                                        ' undoing the snap.
                                        Me.triangle55_4.Left = Me.triangle55_1.Left
                                        Me.triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '########################################################################################## test triangle gauche haut pour objet haut
        If trg1 = 1 Then
            ' This check also runs only after a left anchor. A placed triangle exactly 53 pixels
            ' above on the same Left has its b side facing the piece, and its number pairs with
            ' chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid$(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If Me.triangle55_4.Top - 53 = ctrl3.Top And Me.triangle55_4.Left = ctrl3.Left Then
                                    ' Only colour codes 2 and 4 pass on a b side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the right-anchor branch,
                                        ' but at most one anchor branch runs its neighbour checks
                                        ' per drop.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        'objet
                                        Me.triangle55_4.Top = Me.triangle55_1.Top
                                        Me.triangle55_4.Left = Me.triangle55_1.Left
                                        Me.triangle55_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '###################################################################################################### aide pour trouver objet haut droite
        For h = 1 To 61
            ' Overlap check with i = 2, 4, 6: any placed even-suffix triangle at exactly the
            ' piece's coordinates rejects the drop. It runs whether or not trg1 was set, so it
            ' also tests an unsnapped position before the right-anchor search starts.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle55_4 itself, which fits the pattern
                            ' with h = 55, i = 4 and always shares its own coordinates.
                            If Me.triangle55_4.Top = ctrl4.Top And Me.triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                'objet
                                Me.triangle55_4.Enabled = True
                                ' Rejection restores the start position beside triangle55_1 and
                                ' re-enables the piece.
                                Me.triangle55_4.Top = Me.triangle55_1.Top
                                Me.triangle55_4.Left = Me.triangle55_1.Left
                                Me.triangle55_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'valeur  triangle 1
        If trg1 = 1 Then
            ' Each successful drop opens a new calculseul window. Row 1 (chiffre1, signe1,
            ' chiffre2) holds the anchor pair, row 2 (chiffre3, signe2, chiffre4) the right
            ' neighbour pair, and row 3 (chiffre5, signe3, chiffre6) the pair with the triangle
            ' above.
            Dim lecture As New calculseul
            lecture.Show()
            ' Timer2 is started and valide set to "1" whenever a window opens, in all three
            ' branches.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 for addition, 2 for subtraction, 3 for multiplication
            ' and 4 for division. Any other value leaves row 1's operands and sign as the window
            ' created them.
            If operation = 1 Then
                lecture.chiffre1.Text = chiffre2d
                lecture.chiffre2.Text = chiffre1g
                lecture.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d = 3 and
                ' chiffre1g = 8 make 3 > 8 false, so the row reads 8 - 3. With equal values the
                ' else branch puts chiffre1g first, which shows the same row.
                If chiffre2d > chiffre1g Then
                    lecture.chiffre1.Text = chiffre2d
                    lecture.chiffre2.Text = chiffre1g
                Else
                    lecture.chiffre1.Text = chiffre1g
                    lecture.chiffre2.Text = chiffre2d
                End If

                lecture.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication has no order rule, so the order is drawn at random. Randomize
                ' reseeds from the system timer, and Rnd returns a value in [0, 1). So 2 * Rnd + 1
                ' lies in [1, 3) and Int gives 1 or 2. Example: Rnd = 0.7 gives 2.4, then 2, so
                ' chiffre1g is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    lecture.chiffre1.Text = chiffre2d
                    lecture.chiffre2.Text = chiffre1g
                Else
                    lecture.chiffre1.Text = chiffre1g
                    lecture.chiffre2.Text = chiffre2d
                End If
                lecture.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the subtraction rule, so the first operand is never smaller
                ' than the second.
                If chiffre2d > chiffre1g Then
                    lecture.chiffre1.Text = chiffre2d
                    lecture.chiffre2.Text = chiffre1g
                Else
                    lecture.chiffre1.Text = chiffre1g
                    lecture.chiffre2.Text = chiffre2d
                End If
                lecture.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found, and the same
            ' per-operation rules apply to chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    lecture.chiffre3.Text = chiffre3g
                    lecture.chiffre4.Text = chiffre1d
                    lecture.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        lecture.chiffre3.Text = chiffre3g
                        lecture.chiffre4.Text = chiffre1d
                    Else
                        lecture.chiffre3.Text = chiffre1d
                        lecture.chiffre4.Text = chiffre3g
                    End If
                    lecture.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        lecture.chiffre3.Text = chiffre3g
                        lecture.chiffre4.Text = chiffre1d
                    Else
                        lecture.chiffre3.Text = chiffre1d
                        lecture.chiffre4.Text = chiffre3g
                    End If
                    lecture.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        lecture.chiffre3.Text = chiffre3g
                        lecture.chiffre4.Text = chiffre1d
                    Else
                        lecture.chiffre3.Text = chiffre1d
                        lecture.chiffre4.Text = chiffre3g
                    End If
                    lecture.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the b number of the triangle above with chiffre1h, again only when that
            ' neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    lecture.chiffre5.Text = chiffre4b
                    lecture.chiffre6.Text = chiffre1h
                    lecture.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        lecture.chiffre5.Text = chiffre4b
                        lecture.chiffre6.Text = chiffre1h
                    Else
                        lecture.chiffre5.Text = chiffre1h
                        lecture.chiffre6.Text = chiffre4b
                    End If
                    lecture.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        lecture.chiffre5.Text = chiffre4b
                        lecture.chiffre6.Text = chiffre1h
                    Else
                        lecture.chiffre5.Text = chiffre1h
                        lecture.chiffre6.Text = chiffre4b
                    End If
                    lecture.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        lecture.chiffre5.Text = chiffre4b
                        lecture.chiffre6.Text = chiffre1h
                    Else
                        lecture.chiffre5.Text = chiffre1h
                        lecture.chiffre6.Text = chiffre4b
                    End If
                    lecture.signe3.Text = ":"
                End If
            End If
            'gestion des vides
            If trd1 = 0 Then
                ' A missing neighbour shows "/" in both operands and the result box of its row,
                ' and that result box is disabled.
                lecture.chiffre3.Text = "/"
                lecture.chiffre4.Text = "/"
                lecture.resultat2.Text = "/"
                lecture.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                lecture.chiffre5.Text = "/"
                lecture.chiffre6.Text = "/"
                lecture.resultat3.Text = "/"
                lecture.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are empty, that is, when
            ' the window holds row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                lecture.total.Text = "/"
                lecture.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row's operands get a prefix, so nombrechiffre
            ' = 3 gives "3 x". m3 to m6 are set only for rows whose neighbour exists and stay
            ' untouched otherwise.
            If chiffremultiple = 1 Then
                lecture.m1.Text = nombrechiffre & " x"
                lecture.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    lecture.m3.Text = nombrechiffre & " x"
                    lecture.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    lecture.m5.Text = nombrechiffre & " x"
                    lecture.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '############################################################################ recherche triangle à droite
        If trg1 = 0 Then
            ' This second search runs only when no anchor was found on the left. It looks for a
            ' placed triangle to the right of the piece, whose g side faces the piece's right
            ' edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle55_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the anchor, with the same
                                ' ±10 tolerance. Example: an anchor at Left 200 and a piece at
                                ' Left 165 give 165 - 170 = -5, which is inside, so the piece
                                ' snaps to Left 170.
                                If Me.triangle55_4.Top - ctrl.Top <= 10 And Me.triangle55_4.Top - ctrl.Top >= -10 And Me.triangle55_4.Left - (ctrl.Left - 30) <= 10 And Me.triangle55_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' All codes 1 to 4 pass on a g side, as in the left-anchor
                                    ' branch.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's g number for row 1 of
                                        ' lecture2.
                                        chiffre2g = chiffreg
                                        'objet
                                        'bleu vert
                                        Me.triangle55_4.Top = ctrl.Top
                                        Me.triangle55_4.Left = ctrl.Left - 30
                                        Me.triangle55_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch and is not read
                                        ' anywhere in this method.
                                        gauche = 1
                                        'triangle gauche haut second
                                    Else
                                        Me.triangle55_4.Top = Me.triangle55_1.Top
                                        Me.triangle55_4.Left = Me.triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'gauche haut droite si trg2=1
            If trg2 = 1 Then
                ' This checks for a neighbour exactly 30 pixels to the left on the same Top. Its d
                ' side faces the piece's left edge and pairs with chiffre1g, and only codes 3 and
                ' 4 are accepted.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle55_4.Left - 30 = ctrl2.Left And Me.triangle55_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is also written by the downward branch,
                                            ' but only one of the two branches runs on a given
                                            ' drop.
                                            chiffre3d = chiffred
                                            'bleu vert
                                            trd2 = 1
                                        Else
                                            'objet
                                            Me.triangle55_4.Top = Me.triangle55_1.Top
                                            Me.triangle55_4.Left = Me.triangle55_1.Left
                                            Me.triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'gauche haut haut
            If trg2 = 1 Then
                ' This checks for a neighbour above, using the same test as the first branch: 53
                ' pixels up, same Left, b codes 2 or 4, with the number going into chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If Me.triangle55_4.Top - 53 = ctrl3.Top And Me.triangle55_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'objet
                                            Me.triangle55_4.Top = Me.triangle55_1.Top
                                            Me.triangle55_4.Left = Me.triangle55_1.Left
                                            Me.triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '###################################################################################################### aide pour trouver objet haut droite
            For h = 1 To 61
                ' The overlap rejection is repeated here, now applied after the right-anchor snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If Me.triangle55_4.Top = ctrl4.Top And Me.triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                    'objet
                                    Me.triangle55_4.Enabled = True
                                    Me.triangle55_4.Top = Me.triangle55_1.Top
                                    Me.triangle55_4.Left = Me.triangle55_1.Left
                                    Me.triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'valider gauche
            If trg2 = 1 Then
                ' This window is for a right anchor. Row 1 pairs the anchor's g number with
                ' chiffre1d, row 2 the left neighbour's d number with chiffre1g, and row 3 the
                ' upper neighbour's b number with chiffre1h.
                Dim lecture2 As New calculseul
                lecture2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    lecture2.chiffre1.Text = chiffre2g
                    lecture2.chiffre2.Text = chiffre1d
                    lecture2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule applies again. Example: chiffre2g = 6 and chiffre1d =
                    ' 1 give 6 - 1.
                    If chiffre2g > chiffre1d Then
                        lecture2.chiffre1.Text = chiffre2g
                        lecture2.chiffre2.Text = chiffre1d
                    Else
                        lecture2.chiffre1.Text = chiffre1d
                        lecture2.chiffre2.Text = chiffre2g
                    End If
                    lecture2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        lecture2.chiffre1.Text = chiffre2g
                        lecture2.chiffre2.Text = chiffre1d
                    Else
                        lecture2.chiffre1.Text = chiffre1d
                        lecture2.chiffre2.Text = chiffre2g
                    End If
                    lecture2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        lecture2.chiffre1.Text = chiffre2g
                        lecture2.chiffre2.Text = chiffre1d
                    Else
                        lecture2.chiffre1.Text = chiffre1d
                        lecture2.chiffre2.Text = chiffre2g
                    End If
                    lecture2.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left neighbour was found (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        lecture2.chiffre3.Text = chiffre3d
                        lecture2.chiffre4.Text = chiffre1g
                        lecture2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            lecture2.chiffre3.Text = chiffre3d
                            lecture2.chiffre4.Text = chiffre1g
                        Else
                            lecture2.chiffre3.Text = chiffre1g
                            lecture2.chiffre4.Text = chiffre3d
                        End If
                        lecture2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            lecture2.chiffre3.Text = chiffre3d
                            lecture2.chiffre4.Text = chiffre1g
                        Else
                            lecture2.chiffre3.Text = chiffre1g
                            lecture2.chiffre4.Text = chiffre3d
                        End If
                        lecture2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            lecture2.chiffre3.Text = chiffre3d
                            lecture2.chiffre4.Text = chiffre1g
                        Else
                            lecture2.chiffre3.Text = chiffre1g
                            lecture2.chiffre4.Text = chiffre3d
                        End If
                        lecture2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only if the neighbour above was found (trh2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        lecture2.chiffre5.Text = chiffre4b
                        lecture2.chiffre6.Text = chiffre1h
                        lecture2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            lecture2.chiffre5.Text = chiffre4b
                            lecture2.chiffre6.Text = chiffre1h
                        Else
                            lecture2.chiffre5.Text = chiffre1h
                            lecture2.chiffre6.Text = chiffre4b
                        End If
                        lecture2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            lecture2.chiffre5.Text = chiffre4b
                            lecture2.chiffre6.Text = chiffre1h
                        Else
                            lecture2.chiffre5.Text = chiffre1h
                            lecture2.chiffre6.Text = chiffre4b
                        End If
                        lecture2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            lecture2.chiffre5.Text = chiffre4b
                            lecture2.chiffre6.Text = chiffre1h
                        Else
                            lecture2.chiffre5.Text = chiffre1h
                            lecture2.chiffre6.Text = chiffre4b
                        End If
                        lecture2.signe3.Text = ":"
                    End If
                End If


                '################################################################# vide à gauche
                If trd2 = 0 Then
                    ' Empty rows of lecture2 are blanked the same way as in the first window,
                    ' driven by trd2 and trh2.
                    lecture2.chiffre3.Text = "/"
                    lecture2.chiffre4.Text = "/"
                    lecture2.resultat2.Text = "/"
                    lecture2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    lecture2.chiffre5.Text = "/"
                    lecture2.chiffre6.Text = "/"
                    lecture2.resultat3.Text = "/"
                    lecture2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    lecture2.total.Text = "/"
                    lecture2.total.Enabled = False
                End If
                ' Prefixes for lecture2 are added per filled row, as in the first window.
                If chiffremultiple = 1 Then
                    lecture2.m1.Text = nombrechiffre & " x"
                    lecture2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        lecture2.m3.Text = nombrechiffre & " x"
                        lecture2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        lecture2.m5.Text = nombrechiffre & " x"
                        lecture2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '################################################################################# triangle bas
        If trg1 = 0 And trg2 = 0 Then
            ' This third search runs only when neither side anchor was found. It looks for a
            ' placed triangle directly above the piece, whose b side meets the piece's number
            ' chiffre1h.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle55_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The piece must be within 10 pixels of the spot 53 pixels below
                                ' the anchor, with Left also within 10. Example: an anchor at Top
                                ' 100, Left 200 and a piece at Top 148, Left 204 give 148 - 100 -
                                ' 53 = -5 and 4, both inside, so the piece snaps to Top 153, Left
                                ' 200.
                                If Me.triangle55_4.Top - ctrl.Top - 53 <= 10 And Me.triangle55_4.Top - ctrl.Top - 53 >= -10 And (Me.triangle55_4.Left - ctrl.Left <= 10 And Me.triangle55_4.Left - ctrl.Left >= -10) Then
                                    ' Codes 2 and 4 are the only accepted b colours here too. Any
                                    ' other code rejects the drop without moving the neighbour
                                    ' search forward.
                                    If couleur = 2 Or couleur = 4 Then
                                        'bleu vert
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        'objet
                                        'bleu vert
                                        Me.triangle55_4.Top = ctrl.Top + 53
                                        ' Left is copied from the anchor, so the piece sits
                                        ' exactly under it.
                                        Me.triangle55_4.Left = ctrl.Left
                                        Me.triangle55_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        Me.triangle55_4.Top = Me.triangle55_1.Top
                                        Me.triangle55_4.Left = Me.triangle55_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '################################################################################# triangle bas 
            If trg3 = 1 Then
                ' This checks for a neighbour 30 pixels to the left in the new row. Its d number
                ' pairs with chiffre1g when its code is 3 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If Me.triangle55_4.Left - 30 = ctrl2.Left And Me.triangle55_4.Top = ctrl2.Top Then
                                        ' A refused d code here rejects the drop and re-enables
                                        ' the piece, as in the other neighbour checks.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'objet
                                            Me.triangle55_4.Top = Me.triangle55_1.Top
                                            Me.triangle55_4.Left = Me.triangle55_1.Left
                                            Me.triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '####################################################################################### triangle bas droite haut
            If trg3 = 1 Then
                ' This checks for a neighbour 30 pixels to the right. Its g number goes into
                ' chiffre4g and pairs with chiffre1d. In this branch trh3 marks this right-hand
                ' match, not a neighbour above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "g"
                                    couleur_triangle()


                                    If Me.triangle55_4.Left + 30 = ctrl3.Left And Me.triangle55_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g is written only here and feeds row 3 of
                                            ' lecture3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'objet
                                            Me.triangle55_4.Top = Me.triangle55_1.Top
                                            Me.triangle55_4.Left = Me.triangle55_1.Left
                                            Me.triangle55_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap rejection runs after the downward snap, with the same rules as in the
            ' other two branches.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If Me.triangle55_4.Top = ctrl4.Top And Me.triangle55_4.Left = ctrl4.Left And ctrl4.Name <> "triangle55_4" Then
                                    'objet
                                    Me.triangle55_4.Enabled = True
                                    Me.triangle55_4.Top = Me.triangle55_1.Top
                                    Me.triangle55_4.Left = Me.triangle55_1.Left
                                    Me.triangle55_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'valider bas
            If trg3 = 1 Then
                ' This window is for an anchor above. Row 1 pairs its b number with chiffre1h, row
                ' 2 the left neighbour's d number with chiffre1g, and row 3 the right neighbour's
                ' g number with chiffre1d.
                Dim lecture3 As New calculseul
                lecture3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    lecture3.chiffre1.Text = chiffre2b
                    lecture3.chiffre2.Text = chiffre1h
                    lecture3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule applies. Example: chiffre2b = 7 and chiffre1h = 5 give
                    ' 7 - 5.
                    If chiffre2b > chiffre1h Then
                        lecture3.chiffre1.Text = chiffre2b
                        lecture3.chiffre2.Text = chiffre1h
                    Else
                        lecture3.chiffre1.Text = chiffre1h
                        lecture3.chiffre2.Text = chiffre2b
                    End If
                    lecture3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        lecture3.chiffre1.Text = chiffre2b
                        lecture3.chiffre2.Text = chiffre1h
                    Else
                        lecture3.chiffre1.Text = chiffre1h
                        lecture3.chiffre2.Text = chiffre2b
                    End If
                    lecture3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        lecture3.chiffre1.Text = chiffre2b
                        lecture3.chiffre2.Text = chiffre1h
                    Else
                        lecture3.chiffre1.Text = chiffre1h
                        lecture3.chiffre2.Text = chiffre2b
                    End If
                    lecture3.signe1.Text = ":"
                End If
                ' Row 2 is filled only with a left neighbour (trd3).
                If trd3 = 1 Then
                    If operation = 1 Then
                        lecture3.chiffre3.Text = chiffre3d
                        lecture3.chiffre4.Text = chiffre1g
                        lecture3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            lecture3.chiffre3.Text = chiffre3d
                            lecture3.chiffre4.Text = chiffre1g
                        Else
                            lecture3.chiffre3.Text = chiffre1g
                            lecture3.chiffre4.Text = chiffre3d
                        End If
                        lecture3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            lecture3.chiffre3.Text = chiffre3d
                            lecture3.chiffre4.Text = chiffre1g
                        Else
                            lecture3.chiffre3.Text = chiffre1g
                            lecture3.chiffre4.Text = chiffre3d
                        End If
                        lecture3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            lecture3.chiffre3.Text = chiffre3d
                            lecture3.chiffre4.Text = chiffre1g
                        Else
                            lecture3.chiffre3.Text = chiffre1g
                            lecture3.chiffre4.Text = chiffre3d
                        End If
                        lecture3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only with a right neighbour (trh3), using chiffre4g.
                If trh3 = 1 Then
                    If operation = 1 Then
                        lecture3.chiffre5.Text = chiffre4g
                        lecture3.chiffre6.Text = chiffre1d
                        lecture3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            lecture3.chiffre5.Text = chiffre4g
                            lecture3.chiffre6.Text = chiffre1d
                        Else
                            lecture3.chiffre5.Text = chiffre1d
                            lecture3.chiffre6.Text = chiffre4g
                        End If
                        lecture3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            lecture3.chiffre5.Text = chiffre4g
                            lecture3.chiffre6.Text = chiffre1d
                        Else
                            lecture3.chiffre5.Text = chiffre1d
                            lecture3.chiffre6.Text = chiffre4g
                        End If
                        lecture3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            lecture3.chiffre5.Text = chiffre4g
                            lecture3.chiffre6.Text = chiffre1d
                        Else
                            lecture3.chiffre5.Text = chiffre1d
                            lecture3.chiffre6.Text = chiffre4g
                        End If
                        lecture3.signe3.Text = ":"
                    End If
                End If
                '################################################################# vide à bas
                If trd3 = 0 Then
                    ' Empty rows of lecture3 are blanked by trd3 and trh3, and the total is
                    ' blanked only when both rows are empty.
                    lecture3.chiffre3.Text = "/"
                    lecture3.chiffre4.Text = "/"
                    lecture3.resultat2.Text = "/"
                    lecture3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    lecture3.chiffre5.Text = "/"
                    lecture3.chiffre6.Text = "/"
                    lecture3.resultat3.Text = "/"
                    lecture3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    lecture3.total.Text = "/"
                    lecture3.total.Enabled = False
                End If
                ' Prefixes for lecture3 follow the same per-row rule as the other windows.
                If chiffremultiple = 1 Then

                    lecture3.m1.Text = nombrechiffre & " x"
                    lecture3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        lecture3.m3.Text = nombrechiffre & " x"
                        lecture3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        lecture3.m5.Text = nombrechiffre & " x"
                        lecture3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '########################################################## revenir au début si pas de chiffre
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' This runs when none of the three searches found an anchor, for example on a drop in
            ' empty space or at or below the height limit. The piece returns to triangle55_1's
            ' position, and Enabled is left alone because no snap disabled it.
            Me.triangle55_4.Top = Me.triangle55_1.Top
            Me.triangle55_4.Left = Me.triangle55_1.Left

        End If
        ' Every rejection has already left through Exit Sub, so a flag set here means a successful
        ' drop. compteurtriangle counts those drops and compteur displays the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
