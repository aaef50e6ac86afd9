' Handles mouse release over triangle18_1 on the seul form. A right-click swaps it for
' triangle18_2. Any other release tries to snap the piece next to an already placed triangle in
' Panel1, using three attempts in order: the piece to the right of a placed triangle, then to its
' left, then above it. A later attempt runs only if no earlier one snapped, and each attempt then
' checks for further placed neighbours around the snapped spot. Edge compatibility works by
' building a key such as coul5_2d in couleur1 or chiffre, calling couleur_triangle or chiffrage,
' and reading couleur, chiffred, chiffreg or chiffreh right after the call. A snap opens a
' calculseul form with one arithmetic row per matched edge and increments compteurtriangle, while
' any rejection sends the piece back to triangle18_2's coordinates.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Outside the right-button case the body runs in a fixed order: reset the flags, attempt 1,
    ''' attempt 2 only if attempt 1 did not snap, attempt 3 only if neither did, then the counter
    ''' update. Each later attempt needs all earlier ones to have failed, and every Exit Sub sits
    ''' before its attempt's form is created. So an early exit never leaves a calculseul form half
    ''' filled, and it skips the counter and the final fallback.
    ''' </summary>
    Private Sub triangle18_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_1.MouseUpEvent

        ' One calculseul variable per placement attempt. At most one of them is created in a run,
        ' because the three attempts exclude each other through trg1 and trg2.
        Dim ligne As calculseul
        Dim ligne2 As calculseul
        Dim ligne3 As calculseul

        '(triangle18)

        If (e.button = 2) Then

            ' Right-click swaps in triangle18_2. The handler leaves here, so the placement logic
            ' below does not run for triangle18_1.
            triangle18_1.Visible = False
            triangle18_2.Visible = True

            ' Brought to front so that the swapped-in control draws above the other controls in
            ' its container.
            triangle18_2.BringToFront()
            Exit Sub

        End If

        If (e.button = 1) Then

            ' A left-button release clears _mouseDown before any placement work. A release with a
            ' button other than 1 or 2 leaves the flag unchanged but still runs the placement
            ' below.
            _mouseDown = False

        End If

        ' All nine flags start at 0 on each release. trg1, trg2 and trg3 record that attempt 1, 2
        ' or 3 snapped the piece. The trd and trh flags record matching extra neighbours for that
        ' attempt, and they decide which calculseul rows get real operands and which get
        ' placeholders.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers. chiffre1g is paired with a triangle 30 px to its left,
        ' chiffre1d with one 30 px to its right, and chiffre1b with one 53 px below. Each
        ' calculseul row pairs one of these with the number read from the touching neighbour.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 9

        ' Attempt 1 looks for a placed triangle just left of the piece, so the piece would snap 30
        ' px to its right. Only names ending _2, _4 or _6 are candidates, 61 x 3 = 183 names, and
        ' each name triggers a full scan of Panel1.Controls to find the control with that name.
        For a = 1 To 61 Step 1 'cherche un triangle precedent 

            For b = 2 To 6 Step 2

                triangle = ("triangle" & (a) & "_" & (b))

                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then

                        ' A candidate must be disabled, which is how this handler marks a placed
                        ' piece (see the snap below). Its Top must also be less than socle1.Top
                        ' minus triangle1_1.Height, that is, more than one triangle height above
                        ' the socle's top edge.
                        If ((ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - (triangle1_1.Height)))) Then

                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' triangle5_2 this gives coul5_2d, and a length of 12 covers any
                            ' suffix the loop can build.
                            couleur1 = "coul" & (Mid(triangle, 9, 12) & ("d"))

                            ' couleur is tested right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()

                            ' A 10 px tolerance on each axis around the spot 30 px right of the
                            ' candidate. Example: with the candidate at Left 200, Top 100 and the
                            ' piece released at Left 235, Top 108, the differences are 5 and 8.
                            ' That matches, so the piece moves to Left 230, Top 100.
                            If ((((triangle18_1.Top - ctrl.Top) <= 10) And ((triangle18_1.Top - ctrl.Top) >= -10)) And (((triangle18_1.Left - (ctrl.Left + 30)) <= 10) And ((triangle18_1.Left - (ctrl.Left + 30)) >= -10))) Then

                                ' This edge accepts only couleur 2 or 4. Any other value on a
                                ' candidate inside the window rejects the drop at once, even if a
                                ' later candidate in the scan would have fitted.
                                If ((couleur = 2) Or (couleur = 4)) Then

                                    ' Same key as couleur1. chiffred is read right after chiffrage
                                    ' and kept in chiffre2d as the neighbour's operand for row 1.
                                    chiffre = "coul" & (Mid(triangle, 9, 12) & ("d"))

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snaps to the exact grid spot, so the neighbour searches
                                    ' below can compare positions with plain equality.
                                    triangle18_1.Top = ctrl.Top

                                    triangle18_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same test this
                                    ' handler applies to every other triangle it searches. Any
                                    ' rejection after this point has to re-enable it.
                                    triangle18_1.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Incompatible edge: the piece goes back to triangle18_2's
                                    ' coordinates and the handler ends. No form opens and
                                    ' compteurtriangle is unchanged.
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Runs only after a snap. It looks for a placed triangle exactly 30 px right of the piece,
        ' reads its touching edge with the g key and pairs it with chiffre1d in row 2.
        If (trg1 = 1) Then

            For c = 1 To 61 Step 1 'cherche un triangle precedent 

                For d = 2 To 6 Step 2

                    triangle2 = ("triangle" & (c) & "_" & (d))

                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If (ctrl2.Enabled = False) Then

                                ' The key now ends in g rather than d, because this neighbour
                                ' touches the piece with a different edge than the first
                                ' candidate.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12) & ("g"))

                                couleur_triangle()

                                ' Plain equality is enough here because the piece already sits on
                                ' the grid spot computed from the first candidate. Neighbours are
                                ' 30 px apart horizontally and 53 px vertically.
                                If ((((triangle18_1.Left) + 30) = ctrl2.Left) And ((triangle18_1.Top) = ctrl2.Top)) Then

                                    ' Accepts couleur 3 or 4. A right-hand neighbour is optional,
                                    ' but a neighbour that fails this test rejects the whole drop.
                                    If ((couleur = 3) Or (couleur = 4)) Then

                                        chiffre = "coul" & (Mid(triangle2, 9, 12) & ("g"))

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Re-enabled because the snap above disabled it. Without
                                        ' this it would stay marked as placed while sitting at
                                        ' triangle18_2's coordinates.
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Also runs only after a snap. It looks for a placed triangle 53 px lower at the same
        ' Left, reads it with the h key and pairs the result with chiffre1b in row 3.
        If (trg1 = 1) Then

            For f = 1 To 61 Step 1 'cherche un triangle precedent 

                For g = 2 To 6 Step 2

                    triangle3 = ("triangle" & (f) & "_" & (g))

                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12) & ("h"))

                                couleur_triangle()

                                If ((((triangle18_1.Top) + 53) = ctrl3.Top) And ((triangle18_1.Left) = ctrl3.Left)) Then

                                    ' This edge accepts couleur 1 or 4, and any other value
                                    ' rejects the drop as above.
                                    If ((couleur = 1) Or (couleur = 4)) Then

                                        chiffre = "coul" & (Mid(triangle3, 9, 12) & ("h"))

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check: a disabled triangle ending _1, _3 or _5 at exactly the piece's position
        ' cancels the drop. It runs even if attempt 1 did not snap. In that case it matches only
        ' when the unsnapped piece happens to share exact coordinates with such a triangle.
        For h = 1 To 61 Step 1 'cherche un triangle precedent 

            For i = 1 To 5 Step 2

                triangle4 = ("triangle" & (h) & "_" & (i))

                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If (ctrl4.Enabled = False) Then

                            ' The name test is needed because triangle18_1 is itself odd-numbered
                            ' and, once snapped, is disabled at this very position, so it would
                            ' otherwise match itself.
                            If ((triangle18_1.Top = ctrl4.Top) And (triangle18_1.Left = ctrl4.Left) And (ctrl4.Name <> ("triangle18_1"))) Then

                                triangle18_1.Enabled = True

                                triangle18_1.Top = triangle18_2.Top

                                triangle18_1.Left = triangle18_2.Left

                                triangle18_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Attempt 1 succeeded: a new calculseul form is opened and filled. Row 1 uses the snapped
        ' neighbour, and rows 2 and 3 depend on trd1 and trh1.
        If (trg1 = 1) Then

            ligne = New calculseul

            ligne.Show()
            ' Timer2 is started and valide set to 1 after each successful snap, in all three
            ' attempts.
            Timer2.Enabled = True

            valide.Text = ("1")

            ' operation chooses the exercise, as the sign written to signe1 shows: 1 adds, 2
            ' subtracts, 3 multiplies, 4 divides. For any other value, no operands or sign are
            ' written for the row.
            If (operation = 1) Then

                ligne.chiffre1.Text = (chiffre2d)    '---------1-----------+

                ligne.chiffre2.Text = (chiffre1g)

                ligne.signe1.Text = ("+")

            ElseIf (operation = 2) Then

                ' Subtraction puts the larger number first. Example: chiffre2d 2 and chiffre1g 3
                ' give 3 - 2. When the two are equal, the Else branch puts chiffre1g first, which
                ' reads the same.
                If (chiffre2d > chiffre1g) Then

                    ligne.chiffre1.Text = (chiffre2d)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre1g)

                Else

                    ligne.chiffre1.Text = (chiffre1g)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre2d)


                End If

                ligne.signe1.Text = ("-")


            ElseIf (operation = 3) Then

                ' Operand order for multiplication is random. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, picking one of the two orders. Randomize reseeds
                ' from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If (mul = 1) Then

                    ligne.chiffre1.Text = (chiffre2d)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre1g)

                Else

                    ligne.chiffre1.Text = (chiffre1g)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre2d)

                End If

                ligne.signe1.Text = ("x")

            ElseIf (operation = 4) Then

                ' Division uses the same larger-first test as subtraction.
                If (chiffre2d > chiffre1g) Then

                    ligne.chiffre1.Text = (chiffre2d)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre1g)

                Else

                    ligne.chiffre1.Text = (chiffre1g)    '---------1-----------+

                    ligne.chiffre2.Text = (chiffre2d)


                End If

                ligne.signe1.Text = (":")

            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d.
            If (trd1 = 1) Then

                If (operation = 1) Then

                    ligne.chiffre3.Text = (chiffre3g)    '---------2-----------+

                    ligne.chiffre4.Text = (chiffre1d)

                    ligne.signe2.Text = ("+")

                ElseIf (operation = 2) Then

                    If (chiffre3g > chiffre1d) Then

                        ligne.chiffre3.Text = (chiffre3g)    '---------1-----------+

                        ligne.chiffre4.Text = (chiffre1d)

                    Else

                        ligne.chiffre3.Text = (chiffre1d)    '---------1-----------+

                        ligne.chiffre4.Text = (chiffre3g)

                    End If

                    ligne.signe2.Text = ("-")


                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then

                        ligne.chiffre3.Text = (chiffre3g)    '---------2-----------+

                        ligne.chiffre4.Text = (chiffre1d)

                    Else

                        ligne.chiffre3.Text = (chiffre1d)    '---------2-----------+

                        ligne.chiffre4.Text = (chiffre3g)

                    End If

                    ligne.signe2.Text = ("x")

                ElseIf (operation = 4) Then

                    If (chiffre3g > chiffre1d) Then

                        ligne.chiffre3.Text = (chiffre3g)    '---------1-----------+

                        ligne.chiffre4.Text = (chiffre1d)

                    Else

                        ligne.chiffre3.Text = (chiffre1d)    '---------1-----------+

                        ligne.chiffre4.Text = (chiffre3g)


                    End If

                    ligne.signe2.Text = (":")

                End If

            End If

            ' Row 3 pairs the number read from the triangle below, chiffre4h, with chiffre1b.
            If (trh1 = 1) Then

                If (operation = 1) Then

                    ligne.chiffre5.Text = (chiffre4h)    '---------3-----------+

                    ligne.chiffre6.Text = (chiffre1b)

                    ligne.signe3.Text = ("+")

                ElseIf (operation = 2) Then

                    If (chiffre4h > chiffre1b) Then

                        ligne.chiffre5.Text = (chiffre4h)    '---------1-----------+

                        ligne.chiffre6.Text = (chiffre1b)

                    Else

                        ligne.chiffre5.Text = (chiffre1b)    '---------1-----------+

                        ligne.chiffre6.Text = (chiffre4h)


                    End If

                    ligne.signe3.Text = ("-")


                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then

                        ligne.chiffre5.Text = (chiffre4h)    '---------2-----------+

                        ligne.chiffre6.Text = (chiffre1b)

                    Else

                        ligne.chiffre5.Text = (chiffre1b)    '---------2-----------+

                        ligne.chiffre6.Text = (chiffre4h)

                    End If

                    ligne.signe3.Text = ("x")

                ElseIf (operation = 4) Then

                    If (chiffre4h > chiffre1b) Then

                        ligne.chiffre5.Text = (chiffre4h)    '---------1-----------+

                        ligne.chiffre6.Text = (chiffre1b)

                    Else

                        ligne.chiffre5.Text = (chiffre1b)    '---------1-----------+

                        ligne.chiffre6.Text = (chiffre4h)

                    End If

                    ligne.signe3.Text = (":")

                End If
            End If

            ' A row with no neighbour gets "/" in both operands and in its result box. The result
            ' box is disabled so it cannot be filled in.
            If (trd1 = 0) Then

                ligne.chiffre3.Text = ("/")
                ligne.chiffre4.Text = ("/")
                ligne.resultat2.Text = ("/")
                ligne.resultat2.Enabled = False

            End If

            If (trh1 = 0) Then

                ligne.chiffre5.Text = ("/")
                ligne.chiffre6.Text = ("/")
                ligne.resultat3.Text = ("/")
                ligne.resultat3.Enabled = False

            End If

            ' With neither extra row present, the total field is blanked and disabled too, leaving
            ' only row 1 to answer.
            If ((trd1 = 0) And (trh1 = 0)) Then

                ligne.total.Text = ("/")
                ligne.total.Enabled = False

            End If

            ' When chiffremultiple is 1, row 1's operands and the operands of each row with a
            ' neighbour get a label made of nombrechiffre followed by x. Placeholder rows get
            ' none.
            If (chiffremultiple = 1) Then

                ligne.m1.Text = (nombrechiffre) & (" x")
                ligne.m2.Text = (nombrechiffre) & (" x")

                If (trd1 = 1) Then

                    ligne.m3.Text = (nombrechiffre) & (" x")
                    ligne.m4.Text = (nombrechiffre) & (" x")

                End If

                If (trh1 = 1) Then

                    ligne.m5.Text = (nombrechiffre) & (" x")
                    ligne.m6.Text = (nombrechiffre) & (" x")

                End If

            End If

        End If

        ' Attempt 2 runs only if attempt 1 did not snap. It is the mirror case: a placed triangle
        ' just right of the piece, so the piece snaps 30 px to its left. The candidate's touching
        ' edge is read with the g key and must have couleur 3 or 4.
        If (trg1 = 0) Then

            For a = 1 To 61 Step 1 'cherche un triangle

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & (a) & "_" & (b))
                    'triangle(s) dispo ?
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then
                            'compatible ?
                            If ((ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - (triangle1_1.Height)))) Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12) & ("g"))

                                couleur_triangle()

                                ' The window is centred 30 px left of the candidate. Example: a
                                ' candidate at Left 300 and the piece at Left 262 give 262 - 270 =
                                ' -8, which is inside, so the piece moves to Left 270.
                                If ((((triangle18_1.Top - ctrl.Top) <= 10) And ((triangle18_1.Top - ctrl.Top) >= -10)) And (((triangle18_1.Left - (ctrl.Left - 30)) <= 10) And ((triangle18_1.Left - (ctrl.Left - 30)) >= -10))) Then
                                    'est déja rempli ?
                                    If ((couleur = 3) Or (couleur = 4)) Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12) & ("g"))

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle18_1.Top = ctrl.Top

                                        triangle18_1.Left = (ctrl.Left - 30)

                                        triangle18_1.Enabled = False

                                        trg2 = 1

                                        ' gauche is set to 1 only in this attempt, and this
                                        ' handler never resets it.
                                        gauche = 1

                                    Else

                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Left neighbour: exactly 30 px left of the snapped piece, read with the d key,
            ' couleur 2 or 4, stored in chiffre3d for row 2.
            If (trg2 = 1) Then
                'panel1
                For c = 1 To 61 Step 1 'cherche un triangle indisponible

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & (c) & "_" & (d))

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & ("d"))

                                    couleur_triangle()

                                    ' Exact comparison, since the piece has just been snapped to
                                    ' the grid spot.
                                    If (((triangle18_1.Left) - 30) = ctrl2.Left And (triangle18_1.Top = ctrl2.Top)) Then
                                        'regarde si il est rempli
                                        If ((couleur = 2) Or (couleur = 4)) Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & ("d"))

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            ' Re-enabled because the snap in this attempt disabled
                                            ' the piece.
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'panel1

            If (trg2 = 1) Then

                ' Below neighbour, same rule as in attempt 1: 53 px lower, h key, couleur 1 or 4,
                ' stored in chiffre4h for row 3.
                For f = 1 To 61 Step 1 'cherche un triangle precedent 

                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle" & (f) & "_" & (g))

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & ("h"))

                                    couleur_triangle()

                                    If ((((triangle18_1.Top) + 53) = ctrl3.Top) And ((triangle18_1.Left) = ctrl3.Left)) Then

                                        'regarde si il est rempli
                                        If ((couleur = 1) Or (couleur = 4)) Then

                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & ("h"))

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' Same overlap check as in attempt 1. It runs whenever attempt 1 did not snap, whether
            ' or not this attempt did.
            For h = 1 To 61 Step 1 'cherche un triangle precedent 

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & (h) & "_" & (i))

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If ((triangle18_1.Top = ctrl4.Top) And (triangle18_1.Left = ctrl4.Left) And (ctrl4.Name <> ("triangle18_1"))) Then

                                    triangle18_1.Enabled = True

                                    triangle18_1.Top = triangle18_2.Top

                                    triangle18_1.Left = triangle18_2.Left

                                    triangle18_1.Enabled = True

                                    Exit Sub

                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Attempt 2 form. Row 1 pairs the candidate's chiffre2g with chiffre1d, because the
            ' candidate lies 30 px to the piece's right.
            If (trg2 = 1) Then

                ligne2 = New calculseul

                ligne2.Show()
                Timer2.Enabled = True

                valide.Text = ("1")

                If (operation = 1) Then

                    ligne2.chiffre1.Text = (chiffre2g)    '---------1-----------+

                    ligne2.chiffre2.Text = (chiffre1d)

                    ligne2.signe1.Text = ("+")

                ElseIf (operation = 2) Then

                    If (chiffre2g > chiffre1d) Then

                        ligne2.chiffre1.Text = (chiffre2g)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre1d)

                    Else

                        ligne2.chiffre1.Text = (chiffre1d)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre2g)


                    End If

                    ligne2.signe1.Text = ("-")


                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then

                        ligne2.chiffre1.Text = (chiffre2g)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre1d)

                    Else

                        ligne2.chiffre1.Text = (chiffre1d)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre2g)

                    End If

                    ligne2.signe1.Text = ("x")


                ElseIf (operation = 4) Then

                    If (chiffre2g > chiffre1d) Then

                        ligne2.chiffre1.Text = (chiffre2g)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre1d)

                    Else

                        ligne2.chiffre1.Text = (chiffre1d)    '---------1-----------+

                        ligne2.chiffre2.Text = (chiffre2g)


                    End If

                    ligne2.signe1.Text = (":")

                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If (trd2 = 1) Then

                    If (operation = 1) Then

                        ligne2.chiffre3.Text = (chiffre3d)    '---------2-----------+

                        ligne2.chiffre4.Text = (chiffre1g)

                        ligne2.signe2.Text = ("+")

                    ElseIf (operation = 2) Then

                        If (chiffre3d > chiffre1g) Then

                            ligne2.chiffre3.Text = (chiffre3d)    '---------1-----------+

                            ligne2.chiffre4.Text = (chiffre1g)

                        Else

                            ligne2.chiffre3.Text = (chiffre1g)    '---------1-----------+

                            ligne2.chiffre4.Text = (chiffre3d)

                        End If

                        ligne2.signe2.Text = ("-")


                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then

                            ligne2.chiffre3.Text = (chiffre3d)    '---------2-----------+

                            ligne2.chiffre4.Text = (chiffre1g)

                        Else

                            ligne2.chiffre3.Text = (chiffre1g)    '---------2-----------+

                            ligne2.chiffre4.Text = (chiffre3d)

                        End If

                        ligne2.signe2.Text = ("x")

                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then

                            ligne2.chiffre3.Text = (chiffre3d)    '---------1-----------+

                            ligne2.chiffre4.Text = (chiffre1g)

                        Else

                            ligne2.chiffre3.Text = (chiffre1g)    '---------1-----------+

                            ligne2.chiffre4.Text = (chiffre3d)


                        End If

                        ligne2.signe2.Text = (":")

                    End If

                End If

                ' Row 3 is filled the same way as row 3 of attempt 1.
                If (trh2 = 1) Then

                    If (operation = 1) Then

                        ligne2.chiffre5.Text = (chiffre4h)    '---------3-----------+

                        ligne2.chiffre6.Text = (chiffre1b)

                        ligne2.signe3.Text = ("+")

                    ElseIf (operation = 2) Then

                        If (chiffre4h > chiffre1b) Then

                            ligne2.chiffre5.Text = (chiffre4h)    '---------1-----------+

                            ligne2.chiffre6.Text = (chiffre1b)

                        Else

                            ligne2.chiffre5.Text = (chiffre1b)    '---------1-----------+

                            ligne2.chiffre6.Text = (chiffre4h)


                        End If

                        ligne2.signe3.Text = ("-")


                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then

                            ligne2.chiffre5.Text = (chiffre4h)    '---------2-----------+

                            ligne2.chiffre6.Text = (chiffre1b)

                        Else

                            ligne2.chiffre5.Text = (chiffre1b)    '---------2-----------+

                            ligne2.chiffre6.Text = (chiffre4h)

                        End If

                        ligne2.signe3.Text = ("x")


                    ElseIf (operation = 4) Then

                        If (chiffre4h > chiffre1b) Then

                            ligne2.chiffre5.Text = (chiffre4h)    '---------1-----------+

                            ligne2.chiffre6.Text = (chiffre1b)

                        Else

                            ligne2.chiffre5.Text = (chiffre1b)    '---------1-----------+

                            ligne2.chiffre6.Text = (chiffre4h)

                        End If

                        ligne2.signe3.Text = (":")

                    End If
                End If

                ' Rows without a neighbour get placeholders and disabled result boxes, as in
                ' attempt 1.
                If (trd2 = 0) Then

                    ligne2.chiffre3.Text = ("/")
                    ligne2.chiffre4.Text = ("/")
                    ligne2.resultat2.Text = ("/")
                    ligne2.resultat2.Enabled = False

                End If

                If (trh2 = 0) Then

                    ligne2.chiffre5.Text = ("/")
                    ligne2.chiffre6.Text = ("/")
                    ligne2.resultat3.Text = ("/")
                    ligne2.resultat3.Enabled = False

                End If

                If ((trd2 = 0) And (trh2 = 0)) Then

                    ligne2.total.Text = ("/")
                    ligne2.total.Enabled = False

                End If

                If (chiffremultiple = 1) Then

                    ligne2.m1.Text = (nombrechiffre) & (" x")
                    ligne2.m2.Text = (nombrechiffre) & (" x")

                    If (trd2 = 1) Then

                        ligne2.m3.Text = (nombrechiffre) & (" x")
                        ligne2.m4.Text = (nombrechiffre) & (" x")

                    End If

                    If (trh2 = 1) Then

                        ligne2.m5.Text = (nombrechiffre) & (" x")
                        ligne2.m6.Text = (nombrechiffre) & (" x")

                    End If

                End If

            End If

        End If

        ' Attempt 3 runs only if neither side attempt snapped. It looks for a placed triangle just
        ' below the piece, so the piece snaps 53 px above it at the same Left. The candidate's
        ' edge is read with the h key and paired with chiffre1b.
        If ((trg1 = 0) And (trg2 = 0)) Then

            For a = 1 To 61 Step 1 'cherche un triangle precedent 

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & (a) & "_" & (b))
                    'panel1b
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If ((ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - (triangle1_1.Height)))) Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12) & ("h"))

                                couleur_triangle()

                                ' The window is 10 px around the spot 53 px above the candidate.
                                ' Example: a candidate at Top 200 and the piece at Top 150 give
                                ' (150 - 200) + 53 = 3, which is inside, so the piece moves to Top
                                ' 147 and to the candidate's Left.
                                If ((((triangle18_1.Top - ctrl.Top) + 53) <= 10) And (((triangle18_1.Top - ctrl.Top) + 53) >= -10) And (((triangle18_1.Left - ctrl.Left) <= 10) And ((triangle18_1.Left - ctrl.Left) >= -10))) Then

                                    If ((couleur = 1) Or (couleur = 4)) Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12) & ("h"))

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' Snaps 53 px above the candidate, the vertical step used
                                        ' for every neighbour test in this handler.
                                        triangle18_1.Top = ctrl.Top - 53

                                        triangle18_1.Left = ctrl.Left

                                        triangle18_1.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Side neighbours after a snap from below: a triangle 30 px to the left is read with
            ' the d key into chiffre3d.
            If (trg3 = 1) Then

                For c = 1 To 61 Step 1 'cherche un triangle precedent 

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & (c) & "_" & (d))

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & ("d"))

                                    couleur_triangle()

                                    If (((triangle18_1.Left) - 30) = ctrl2.Left And (triangle18_1.Top = ctrl2.Top)) Then

                                        If ((couleur = 2) Or (couleur = 4)) Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & ("d"))

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' A triangle 30 px to the right is read with the g key into chiffre3g. It sets the
            ' same trd3 flag as the left-hand search.
            If (trg3 = 1) Then

                For f = 1 To 61 Step 1 'cherche un triangle precedent 

                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle" & (f) & "_" & (g))

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & ("g"))

                                    couleur_triangle()

                                    If (((triangle18_1.Left) + 30) = ctrl3.Left And (triangle18_1.Top = ctrl3.Top)) Then

                                        If ((couleur = 3) Or (couleur = 4)) Then

                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & ("g"))

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap check for attempt 3. It runs whenever neither side attempt snapped.
            For h = 1 To 61 Step 1 'cherche un triangle precedent 

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & (h) & "_" & (i))

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If ((triangle18_1.Top = ctrl4.Top) And (triangle18_1.Left = ctrl4.Left) And (ctrl4.Name <> ("triangle18_1"))) Then

                                    triangle18_1.Enabled = True

                                    triangle18_1.Top = triangle18_2.Top

                                    triangle18_1.Left = triangle18_2.Left

                                    triangle18_1.Enabled = True

                                    Exit Sub

                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Attempt 3 form. Row 1 pairs chiffre2h, read from the triangle below, with chiffre1b.
            If (trg3 = 1) Then

                ligne3 = New calculseul

                ligne3.Show()
                Timer2.Enabled = True

                valide.Text = ("1")

                If (operation = 1) Then

                    ligne3.chiffre1.Text = (chiffre2h)    '---------1-----------+

                    ligne3.chiffre2.Text = (chiffre1b)

                    ligne3.signe1.Text = ("+")

                ElseIf (operation = 2) Then

                    If (chiffre2h > chiffre1b) Then

                        ligne3.chiffre1.Text = (chiffre2h)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre1b)

                    Else

                        ligne3.chiffre1.Text = (chiffre1b)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre2h)

                    End If

                    ligne3.signe1.Text = ("-")


                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then

                        ligne3.chiffre1.Text = (chiffre2h)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre1b)

                    Else

                        ligne3.chiffre1.Text = (chiffre1b)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre2h)

                    End If

                    ligne3.signe1.Text = ("x")


                ElseIf (operation = 4) Then

                    If (chiffre2h > chiffre1b) Then

                        ligne3.chiffre1.Text = (chiffre2h)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre1b)

                    Else

                        ligne3.chiffre1.Text = (chiffre1b)    '---------1-----------+

                        ligne3.chiffre2.Text = (chiffre2h)


                    End If

                    ligne3.signe1.Text = (":")

                End If

                ' When trd3 is set, row 2 pairs chiffre3d with chiffre1g.
                If (trd3 = 1) Then

                    If (operation = 1) Then

                        ligne3.chiffre3.Text = (chiffre3d)    '---------2-----------+

                        ligne3.chiffre4.Text = (chiffre1g)

                        ligne3.signe2.Text = ("+")

                    ElseIf (operation = 2) Then

                        If (chiffre3d > chiffre1g) Then

                            ligne3.chiffre3.Text = (chiffre3d)    '---------1-----------+

                            ligne3.chiffre4.Text = (chiffre1g)

                        Else

                            ligne3.chiffre3.Text = (chiffre1g)    '---------1-----------+

                            ligne3.chiffre4.Text = (chiffre3d)

                        End If

                        ligne3.signe2.Text = ("-")


                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then

                            ligne3.chiffre3.Text = (chiffre3d)    '---------2-----------+

                            ligne3.chiffre4.Text = (chiffre1g)

                        Else

                            ligne3.chiffre3.Text = (chiffre1g)    '---------2-----------+

                            ligne3.chiffre4.Text = (chiffre3d)

                        End If

                        ligne3.signe2.Text = ("x")


                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then

                            ligne3.chiffre3.Text = (chiffre3d)    '---------1-----------+

                            ligne3.chiffre4.Text = (chiffre1g)

                        Else

                            ligne3.chiffre3.Text = (chiffre1g)    '---------1-----------+

                            ligne3.chiffre4.Text = (chiffre3d)


                        End If

                        ligne3.signe2.Text = (":")

                    End If
                End If

                If (trh3 = 1) Then

                    If (operation = 1) Then

                        ligne3.chiffre5.Text = (chiffre4h)    '---------3-----------+

                        ligne3.chiffre6.Text = (chiffre1b)

                        ligne3.signe3.Text = ("+")

                    ElseIf (operation = 2) Then

                        If (chiffre4h > chiffre1b) Then

                            ligne3.chiffre5.Text = (chiffre4h)    '---------1-----------+

                            ligne3.chiffre6.Text = (chiffre1b)

                        Else

                            ligne3.chiffre5.Text = (chiffre1b)    '---------1-----------+

                            ligne3.chiffre6.Text = (chiffre4h)

                        End If

                        ligne3.signe3.Text = ("-")


                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then

                            ligne3.chiffre5.Text = (chiffre4h)    '---------2-----------+

                            ligne3.chiffre6.Text = (chiffre1b)

                        Else

                            ligne3.chiffre5.Text = (chiffre1b)    '---------2-----------+

                            ligne3.chiffre6.Text = (chiffre4h)

                        End If

                        ligne3.signe3.Text = ("x")

                    ElseIf (operation = 4) Then

                        If (chiffre4h > chiffre1b) Then

                            ligne3.chiffre5.Text = (chiffre4h)    '---------1-----------+

                            ligne3.chiffre6.Text = (chiffre1b)

                        Else

                            ligne3.chiffre5.Text = (chiffre1b)    '---------1-----------+

                            ligne3.chiffre6.Text = (chiffre4h)

                        End If

                        ligne3.signe3.Text = (":")

                    End If

                End If

                ' Placeholder rows are filled the same way as in the other two attempts.
                If (trd3 = 0) Then

                    ligne3.chiffre3.Text = ("/")
                    ligne3.chiffre4.Text = ("/")
                    ligne3.resultat2.Text = ("/")
                    ligne3.resultat2.Enabled = False

                End If

                If (trh3 = 0) Then

                    ligne3.chiffre5.Text = ("/")
                    ligne3.chiffre6.Text = ("/")
                    ligne3.resultat3.Text = ("/")
                    ligne3.resultat3.Enabled = False

                End If

                If ((trd3 = 0) And (trh3 = 0)) Then

                    ligne3.total.Text = ("/")
                    ligne3.total.Enabled = False

                End If

                If (chiffremultiple = 1) Then

                    ligne3.m1.Text = (nombrechiffre) & (" x")
                    ligne3.m2.Text = (nombrechiffre) & (" x")

                    If (trd3 = 1) Then

                        ligne3.m3.Text = (nombrechiffre) & (" x")
                        ligne3.m4.Text = (nombrechiffre) & (" x")

                    End If

                    If (trh3 = 1) Then

                        ligne3.m5.Text = (nombrechiffre) & (" x")
                        ligne3.m6.Text = (nombrechiffre) & (" x")

                    End If

                End If

            End If

        End If

        ' A successful attempt counts one placed piece, and compteur shows the running total kept
        ' in compteurtriangle.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)

        End If

        ' No attempt snapped, because no candidate was close enough or none existed, so the piece
        ' returns to triangle18_2's coordinates. Its Enabled state is not changed here.
        If ((trg1 = 0) And (trg2 = 0) And (trg3 = 0)) Then

            triangle18_1.Top = triangle18_2.Top
            triangle18_1.Left = triangle18_2.Left


        End If

    End Sub


End Class
