' Handles the release of the draggable triangle tile triangle10_2 on the board in Panel1. It tries
' to snap the tile beside or under a tile already placed, checks that the touching sides carry an
' accepted colour code, and on success opens a calculseul window holding one to three exercises
' built from the numbers on the touching sides. Placement is tried in a fixed order: to the right
' of a placed tile, then to its left, then under it. Each attempt is gated by the trg1, trg2 and
' trg3 flags of the attempts before it. Shared state (couleur1/couleur, chiffre and the chiffre*
' values, operation, chiffremultiple, nombrechiffre, compteurtriangle) carries data between this
' handler and the helpers couleur_triangle and chiffrage, and a rejected drop sends the tile back
' to triangle10_1's position through the retour label.
Imports System.Math
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The code treats a tile with Enabled = False as already placed, and it disables triangle10_2
    ''' itself as soon as it snaps it. The numbers on this tile's own sides are fixed below, and the
    ''' placed neighbours' numbers are read through chiffrage.
    ''' </summary>
    Private Sub triangle10_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_2.MouseUpEvent

        ' Button code 2, the right button, swaps this tile for triangle10_3. The handler stops
        ' there, so the placement scans below do not run for triangle10_2.
        If e.button = 2 Then
            triangle10_2.Visible = False
            triangle10_3.Visible = True
            triangle10_3.BringToFront()
            Exit Sub
        End If


        ' Only button code 1 clears the drag flag. Any button code other than 2 still goes on to
        ' the placement checks.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags are not locals, so they are reset on every release; otherwise values
        ' from an earlier drop would leak in. trgN marks that attempt N found an anchor tile, and
        ' trdN and trhN mark the extra neighbours found during that same attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this tile's three sides. g is paired with a neighbour's d side,
        ' d with a neighbour's g side, and h with the b side of a tile above or below, as the
        ' exercise rows further down show.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 3

        ' Attempt 1 places the tile to the right of a placed tile. Only suffixes 1, 3 and 5 are
        ' scanned here; even suffixes such as this tile's own 2 are covered only by the overlap
        ' check further down. Each name is found by walking every control in Panel1, so the work
        ' grows as 61 × 3 × the control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The Top condition refuses any drop that is not at least one tile height
                        ' above socle1. This condition exists only in the anchor scans, not in the
                        ' neighbour scans.
                        If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 strips the 8-letter "triangle" prefix, so
                            ' "triangle10_3" gives "coul10_3d". couleur_triangle is called right
                            ' after, and couleur is then tested once the drop is in range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' This is the snap window: within 10 px of the neighbour's Top and
                            ' within 10 px of a point 30 px right of its Left. Example: neighbour
                            ' at Left 200, Top 100, drop at Left 236, Top 95 gives 6 and -5, both
                            ' in range, so the tile moves to Left 230, Top 100.
                            If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And
                               (triangle10_2.Left - (ctrl.Left + 30)) <= 10 And (triangle10_2.Left - (ctrl.Left + 30)) >= -10 Then
                                'on vrifie la couleur et le chiffre
                                If couleur = 1 Or couleur = 4 Then
                                    ' The neighbour's d side is accepted with colour code 1 or 4.
                                    ' chiffrage is called after chiffre is set, and its result is
                                    ' read through chiffred into chiffre2d, which row 1 pairs with
                                    ' chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'le chiffre du triangle de gauche
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exactly Left + 30 and the same Top is what lets
                                    ' the later neighbour scans use exact equality. The loop keeps
                                    ' going after a match, so a later tile that also falls in the
                                    ' window overwrites chiffre2d and the position.
                                    triangle10_2.Top = ctrl.Top
                                    triangle10_2.Left = ctrl.Left + 30
                                    triangle10_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle10_1's
                                    ' place. It then jumps past everything else, so no exercise
                                    ' window opens and the counter is not touched.
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    GoTo retour
                                End If

                            End If


                        End If
                    End If

                Next
            Next
        Next


        'on vrifie si un triangle de droite tait plac l'endroit que vous avez choisi
        If trg1 = 1 Then
            ' This second neighbour check of attempt 1 looks for a placed tile exactly 30 px right
            ' of the snapped tile at the same Top. There is no tolerance here, so it only works
            ' because the tile was just aligned on its anchor.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' A name match alone is not enough; the candidate must also be placed
                            ' (disabled).
                            If ctrl2.Enabled = False Then

                                ' The g side is read because it is the side that faces this tile's
                                ' d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle10_2.Left + 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 are accepted. The number goes to chiffre3g,
                                    ' which row 2 pairs with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already disabled by the snap, so a
                                        ' rejection here must re-enable it as well as move it
                                        ' back.
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        GoTo retour
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on vrifie si un triangle du haut tait plac l'endroit que vous avez choisi
        If trg1 = 1 Then

            ' This third neighbour check looks for a placed tile 53 px higher at the same Left.
            ' For example, a snapped Top of 153 matches a tile at Top 100. Its b side faces this
            ' tile's h side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Exact equality again: a tile 52 or 54 px higher is not counted
                                ' as touching.
                                If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted. The number goes to chiffre4b,
                                    ' which row 3 pairs with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True
                                        GoTo retour
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on verifie si le chapeau est plac sur un triangle
        For h = 1 To 61
            ' The overlap check runs whether or not attempt 1 succeeded. Any placed even-suffix
            ' tile at exactly the same Top and Left refuses the drop. The name test excludes
            ' triangle10_2 itself, which is disabled after a snap and would otherwise match its
            ' own position.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                ' Enabled is set back before and after the move, so the tile can
                                ' be picked up again after being sent back.
                                triangle10_2.Enabled = True
                                triangle10_2.Top = triangle10_1.Top
                                triangle10_2.Left = triangle10_1.Left
                                triangle10_2.Enabled = True
                                GoTo retour
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'Activation du calcul seul
        If trg1 = 1 Then
            ' The local seul is a new calculseul window, not this form, and every successful drop
            ' opens a separate window. Timer2 is started and valide is set to "1" only on this
            ' success path.
            Dim seul As New calculseul
            seul.Show()

            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the anchor's d number with this tile's g number. operation picks the
            ' sign: 1 add, 2 subtract, 3 multiply, 4 divide. For any other value no branch writes
            ' row 1.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. With chiffre2d = 4 and chiffre1g =
                ' 2 the row reads 4 - 2; with chiffre2d = 1 it reads 2 - 1. On a tie the Else
                ' branch runs, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and the factor order is picked at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found: its g number against
            ' this tile's d number, with the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If

                    seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If

            End If


            ' Row 3 pairs the number of the tile above with this tile's h number, again under the
            ' same sign rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4b
                    seul.chiffre6.Text = chiffre1h
                    seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If

                    seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = ":"
                End If

            End If

            ' Rows with no neighbour show "/" and have their answer box disabled, so the window
            ' only asks for the rows that exist.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If

            ' When only row 1 exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row labels both of its numbers with
            ' nombrechiffre followed by " x". Row 1 always gets the labels; rows 2 and 3 get them
            ' only when they were filled.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If



        ' Attempt 2 runs only when attempt 1 found no anchor, including when it jumped out. It
        ' places the tile to the left of a placed tile.
        If trg1 = 0 Then
            'il n'y a pas de triangle de gauche
            'si vous n'avez pas mis de triangle de gauche on vrifie s'il y en avait un l'endroit que vous avez choisi
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same ±10 px, now centred 30 px left of the
                                ' neighbour. Example: neighbour at Left 200, Top 100, drop at Left
                                ' 165, Top 108 gives -5 and 8, so the tile snaps to Left 170, Top
                                ' 100.
                                If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And
                                   triangle10_2.Left - (ctrl.Left - 30) <= 10 And triangle10_2.Left - (ctrl.Left - 30) >= -10 Then
                                    'On verifie la couleur et le chiffre

                                    If couleur = 3 Or couleur = 4 Then
                                        ' The neighbour's g side faces this tile's d side and is
                                        ' accepted with codes 3 or 4. chiffre2g is then paired
                                        ' with chiffre1d in row 1.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'le chiffre du triangle de gauche
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_2.Top = ctrl.Top
                                        triangle10_2.Left = ctrl.Left - 30
                                        triangle10_2.Enabled = False
                                        ' gauche is set only on this path.
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        GoTo retour
                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'on vrifie si un triangle de droite tait plac l'endroit que vous avez choisi
            If trg2 = 1 Then
                ' The second neighbour for attempt 2 is a placed tile exactly 30 px left of the
                ' snapped tile. Its d side is accepted with codes 1 or 4 and fills chiffre3d,
                ' which is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    ' d is read here, the mirror of attempt 1, because this
                                    ' neighbour touches this tile's g side.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            GoTo retour
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on vrifie si un triangle du haut tait plac l'endroit que vous avez choisi
            If trg2 = 1 Then
                ' The tile-above check is the same as in attempt 1: 53 px higher, same Left, b
                ' side with codes 2 or 4, result in chiffre4b and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            GoTo retour
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on verifie si le chapeau est plac sur un triangle
            For h = 1 To 61
                ' This overlap check now tests the attempt-2 position. When attempt 1 failed, the
                ' same check has already run once on the unsnapped drop position.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                    triangle10_2.Enabled = True
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    triangle10_2.Enabled = True
                                    GoTo retour
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Activation du calcul seul
            If trg2 = 1 Then
                ' The window is built as in attempt 1 with mirrored pairings: row 1 chiffre2g with
                ' chiffre1d, row 2 chiffre3d with chiffre1g, row 3 chiffre4b with chiffre1h.
                Dim seul As New calculseul
                seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2g
                    seul.chiffre2.Text = chiffre1d
                    seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 3 and chiffre1d = 7 gives 7 - 3,
                    ' because the Else branch puts the larger number first.
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If

                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the tile 30 px to the left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If

                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the same tile-above pairing as in attempt 1, gated by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If

                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                ' Rows whose neighbour is missing are blanked with "/" and their answer boxes
                ' disabled, as in attempt 1.
                If trd2 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in attempt 1, gated by trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        'S'il n'y a pas de triangle de gauche et de droite

        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither side placement found an anchor. It places the tile
            ' under a placed tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is centred 53 px below the neighbour's Top at the
                                ' same Left. Example: neighbour at Top 100, Left 200, drop at Top
                                ' 160, Left 195 gives 160 - 100 - 53 = 7 and -5, so the tile snaps
                                ' to Top 153, Left 200.
                                If triangle10_2.Top - ctrl.Top - 53 <= 10 And triangle10_2.Top - ctrl.Top - 53 >= -10 And
                                   triangle10_2.Left - ctrl.Left <= 10 And triangle10_2.Left - ctrl.Left >= -10 Then
                                    'On verifie la couleur et le chiffre

                                    If couleur = 2 Or couleur = 4 Then
                                        ' The neighbour's b side is accepted with codes 2 or 4.
                                        ' chiffre2b is paired with chiffre1h in row 1.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'le chiffre du triangle de gauche
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle10_2.Top = ctrl.Top + 53
                                        triangle10_2.Left = ctrl.Left
                                        triangle10_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        GoTo retour
                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'on vrifie si un triangle de droite tait plac l'endroit que vous avez choisi
            If trg3 = 1 Then
                ' After the snap under a tile, a placed tile exactly 30 px to the left whose d
                ' side has code 1 or 4 fills chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            GoTo retour
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on vrifie si un triangle du haut tait plac l'endroit que vous avez choisi
            If trg3 = 1 Then
                ' This scan looks for a placed tile exactly 30 px to the right at the same Top.
                ' Its g side is accepted with codes 3 or 4 and fills chiffre4g and trh3, so row 3
                ' here comes from a side neighbour.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle10_2.Left + 30 = ctrl3.Left And triangle10_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            GoTo retour
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'on verifie si le chapeau est plac sur un triangle
            For h = 1 To 61
                ' The overlap check runs a third time, against the position reached in attempt 3.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                    triangle10_2.Enabled = True
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    triangle10_2.Enabled = True
                                    GoTo retour
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Activation du calcul seul
            If trg3 = 1 Then
                ' Pairings for attempt 3: row 1 chiffre2b with chiffre1h, row 2 chiffre3d with
                ' chiffre1g, row 3 chiffre4g with chiffre1d.
                Dim seul As New calculseul
                seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2b
                    seul.chiffre2.Text = chiffre1h
                    seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 5 and chiffre1h = 3 gives 5 - 3 in row 1.
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If

                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If

                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If

                End If


                ' Row 3 here is filled from the right-hand neighbour found in attempt 3, not from
                ' a tile above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4g
                        seul.chiffre6.Text = chiffre1d
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are blanked and disabled under the same rule, now
                ' driven by trd3 and trh3.
                If trd3 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        'S'il n'y avait aucun triangle ct
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt found an anchor, so the tile goes back to triangle10_1's position without
            ' any exercise window.
            triangle10_2.Top = triangle10_1.Top
            triangle10_2.Left = triangle10_1.Left
        End If

        ' The placed-tile counter goes up by one per successful drop, and the compteur label shows
        ' the new value. Rejected drops jump to retour and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
' Every rejection jumps here, and nothing runs after it.
retour:
    End Sub
End Class
