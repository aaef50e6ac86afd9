' Handles the mouse-up that ends a drag of triangle50_2 on Panel1. It tries to snap the piece
' against an already placed triangle, checks the code on each touching side, and on success opens
' a calculseul form holding one exercise for each matched side. Three arrangements are tried in
' turn: 30 pixels right of a found triangle (trg1), 30 pixels left of it (trg2), or 53 pixels
' below it (trg3), and a later one runs only if no earlier one snapped. Each arrangement runs the
' same chain: a snap search, two exact-position neighbour checks, an overlap check, then form
' filling from the chiffre values gathered along the way. Side names reach couleur_triangle
' through couleur1 and chiffrage through chiffre, and the answers are read back from couleur and
' from chiffred, chiffreg or chiffreb.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle50_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_2.MouseUpEvent
        ' A right-click hides triangle50_2 and shows triangle50_3. The placement checks below do not
        ' run after it; only button 1 clears _mouseDown.
        If e.button = 2 Then
            Me.triangle50_2.Visible = False
            Me.triangle50_3.Visible = True

            ' BringToFront puts the newly shown triangle50_3 above any overlapping controls in the
            ' panel, so it is drawn on top where it overlaps them.
            triangle50_3.BringToFront()
            Exit Sub
        End If
        ' Any other button, such as the middle one, leaves _mouseDown as it was but still runs all
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '###############################################################################################################
        '### triangle du haut g/d /b enfin toutes les hypotheses de positionnement du triangle par rapport aux autres###
        '###############################################################################################################





        trg1 = 0
        ' Every found-flag is cleared at the start of each drop, so a side matched on an earlier
        ' mouse-up can't make this one show rows or bump the counter. In each group of three, the
        ' first flag marks the snap and the other two mark the extra sides checked after it.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed numbers. In every arrangement a neighbour's d value is
        ' paired with chiffre1g, a g value with chiffre1d and a b value with chiffre1h. For
        ' example, a snap in arrangement 1 under operation 1 shows chiffre2d + 5 on the first row.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 2
        '##################du haut sens normal#########################

        For a = 1 To 61
            ' Only odd second indices (1, 3, 5) are snap targets, with first indices 1 to 61. A
            ' built name that matches no control simply finds nothing and is skipped.
            For b = 1 To 5 Step 2
                ' Builds names such as "triangle12_3" for a = 12, b = 3; the For Each below then
                ' looks for a control with exactly that name.
                triangle = "triangle" & a & "_" & b

                ' The whole Panel1 control list is walked for each of the 183 names (61 × 3),
                ' whether or not a snap has already happened.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control is taken as a placed piece, matching the Enabled =
                        ' False set on a successful snap below. triangle50_2 must also sit higher
                        ' than socle1's top by more than triangle1_1's height; a drop lower than
                        ' that can't snap in this arrangement.
                        If ctrl.Enabled = False And Me.triangle50_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the 8 characters of "triangle" and keeps
                            ' the index part, so "triangle12_3" gives "coul12_3d". The d suffix
                            ' selects that piece's d side, which is the side facing a piece placed
                            ' to its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate before the distance
                            ' test, so couleur always holds the answer for the last name tried,
                            ' even when that candidate turns out to be out of range.
                            Call couleur_triangle()
                            ' Snap window of ±10 pixels on each axis around the spot 30 pixels
                            ' right of ctrl. With ctrl at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 passes (137 − 130 = 7, 195 − 200 = −5) and the piece moves
                            ' to Left 130, Top 200; a drop at Left 141 fails (11).
                            If Me.triangle50_2.Top - ctrl.Top <= 10 And Me.triangle50_2.Top - ctrl.Top >= -10 And Me.triangle50_2.Left - (ctrl.Left + 30) <= 10 And Me.triangle50_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only codes 1 and 4 are accepted. A candidate in
                                ' range with any other couleur rejects the whole drop, and
                                ' arrangements 2 and 3 are then never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same side name goes to chiffrage. For a d side, its
                                    ' number is read from chiffred and kept in chiffre2d for the
                                    ' first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Top and Left are set exactly from ctrl, because the
                                    ' neighbour and overlap checks that follow compare positions
                                    ' with = and no tolerance.
                                    Me.triangle50_2.Top = ctrl.Top
                                    Me.triangle50_2.Left = ctrl.Left + 30 'décalage normal pour un triangle standard
                                    ' Disabling marks the piece as placed for every later disabled
                                    ' test. triangle50_2 now also matches its own even-index name
                                    ' in the overlap scan, which is why that scan excludes it by
                                    ' name.
                                    Me.triangle50_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected code the piece returns to triangle50_1's
                                    ' position and the handler ends, so no form opens and
                                    ' compteurtriangle is unchanged. Enabled is not touched on
                                    ' this path.
                                    With triangle50_2
                                        .Top = triangle50_1.Top
                                        .Left = triangle50_1.Left
                                    End With
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next
            Next
        Next
        ' The neighbour checks run only after a snap, since they test exact offsets from the
        ' snapped position.
        If trg1 = 1 Then

            ' Looks for a placed odd-index piece exactly 30 pixels to the right on the same row.
            ' Its g side touches this piece, and its number is later paired with chiffre1d.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' Same name building as the snap search, in separate variables so the first
                    ' search's last name in triangle is left as it was.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix asks couleur_triangle for the side that faces a
                                ' piece on its left, here triangle50_2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Exact equality: a piece even one pixel off is ignored, not
                                ' rejected, and the second row is then shown as "/".
                                If Me.triangle50_2.Left + 30 = ctrl2.Left And Me.triangle50_2.Top = ctrl2.Top Then
                                    ' Codes 3 or 4 accept this side. Any other code undoes the
                                    ' drop even though the snap itself succeeded.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is the neighbour's number for the second row
                                        ' of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so besides moving
                                        ' it back, Enabled is restored to True; the piece then no
                                        ' longer counts as placed in later disabled tests.
                                        With triangle50_2
                                            .Top = triangle50_1.Top
                                            .Left = triangle50_1.Left
                                            .Enabled = True
                                        End With
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side check: a placed odd-index piece exactly 53 pixels above with the same Left.
        ' Its b value is later paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The b suffix selects the bottom-facing side of the piece above.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Top − 53 must equal ctrl3.Top exactly. With the piece snapped to
                                ' Top 200, only a placed piece at Top 147 and the same Left is
                                ' found.
                                If Me.triangle50_2.Top - 53 = ctrl3.Top And Me.triangle50_2.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 is accepted on a b side; only a value
                                    ' outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b carries the piece above's number to the third
                                        ' row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else    '########## en fesant le changement de position#####
                                        With triangle50_2
                                            .Top = triangle50_1.Top
                                            .Left = triangle50_1.Left
                                            .Enabled = True
                                        End With
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        '###########################################################
        '#########le cas ou le trog se met sur socle1##############
        '###########################################################
        For h = 1 To 61
            ' Even second indices (2, 4, 6) are never snap targets. This pass only rejects a drop
            ' that lands exactly on one that is already placed. It runs even when trg1 is 0, so
            ' such a drop is sent back here before arrangement 2 is tried.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Without the name test, the snapped and disabled triangle50_2 would
                            ' match its own position and every successful snap would be undone.
                            If Me.triangle50_2.Top = ctrl4.Top And Me.triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                With triangle50_2
                                    .Enabled = True
                                    .Top = triangle50_1.Top
                                    .Left = triangle50_1.Left
                                    .Enabled = True
                                End With
                                Exit Sub
                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' Reaching here with trg1 = 1 means the snap, both neighbour checks and the overlap check
        ' all passed, because each failure exits earlier.
        If trg1 = 1 Then

            ' A new calculseul form is created on every successful drop. Show is non-modal, so the
            ' form appears and the handler goes on to fill its fields.
            Dim c6 As New calculseul()
            c6.Show()
            ' operation picks the sign for every row: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any
            ' other value leaves the first-row fields of the new form untouched.
            If operation = 1 Then
                ' For addition the neighbour's number is always written first and this piece's
                ' second.
                c6.chiffre1.Text = chiffre2d
                c6.chiffre2.Text = chiffre1g
                c6.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction, whichever number compares greater under > goes first. For
                ' example, chiffre2d 3 and chiffre1g 5 show 5 - 3. Equal values take the Else
                ' branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                    c6.chiffre1.Text = chiffre2d
                    c6.chiffre2.Text = chiffre1g
                Else
                    c6.chiffre1.Text = chiffre1g       '###on echange le plus grand chiffre'
                    c6.chiffre2.Text = chiffre2d
                End If
                c6.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer. Int(2 * Rnd() + 1)
                ' maps Rnd's range [0, 1) to 1 or 2. For example, Rnd 0.3 gives Int(1.6) = 1, so
                ' the neighbour's number comes first; Rnd 0.7 gives Int(2.4) = 2, so this piece's
                ' number comes first.
                Randomize()
                'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                    c6.chiffre1.Text = chiffre2d
                    c6.chiffre2.Text = chiffre1g
                Else
                    c6.chiffre1.Text = chiffre1g
                    c6.chiffre2.Text = chiffre2d
                End If
                c6.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same greater-first rule as subtraction, so with 3 and 5 the
                ' row reads 5 : 3.
                If chiffre2d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                    c6.chiffre1.Text = chiffre2d
                    c6.chiffre2.Text = chiffre1g
                Else
                    c6.chiffre1.Text = chiffre1g       '###on echange le plus grand chiffre'
                    c6.chiffre2.Text = chiffre2d
                End If
                c6.signe1.Text = ":"

            End If

            '###########################deuxieme bande##################################
            If trd1 = 1 Then

                ' Second row, only when the right-hand neighbour was found: chiffre3g against
                ' chiffre1d, with the same per-operation ordering rules as the first row.
                If operation = 1 Then
                    c6.chiffre3.Text = chiffre3g
                    c6.chiffre4.Text = chiffre1d
                    c6.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' Greater-first again; for example chiffre3g 7 and chiffre1d 6 show 7 - 6.
                    If chiffre3g > chiffre1d Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre3.Text = chiffre3g
                        c6.chiffre4.Text = chiffre1d
                    Else
                        c6.chiffre3.Text = chiffre1d      '###on echange le plus grand chiffre'
                        c6.chiffre4.Text = chiffre3g
                    End If
                    c6.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh 1-or-2 draw, independent of the first row's, so the two rows can be
                    ' ordered differently.
                    Randomize()
                    'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                    mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                    If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                        c6.chiffre3.Text = chiffre3g
                        c6.chiffre4.Text = chiffre1d
                    Else
                        c6.chiffre3.Text = chiffre1d
                        c6.chiffre4.Text = chiffre3g
                    End If
                    c6.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre3.Text = chiffre3g
                        c6.chiffre4.Text = chiffre1d
                    Else
                        c6.chiffre3.Text = chiffre1d       '###on echange le plus grand chiffre'
                        c6.chiffre4.Text = chiffre3g
                    End If
                    c6.signe2.Text = ":"
                End If

            End If
            '############################################################################
            '############################################################################
            If trh1 = 1 Then
                ' Third row, only when the piece above was found: chiffre4b against chiffre1h (2),
                ' ordered by the same rules.
                If operation = 1 Then
                    c6.chiffre5.Text = chiffre4b
                    c6.chiffre6.Text = chiffre1h
                    c6.signe3.Text = "+"
                ElseIf operation = 2 Then

                    ' With chiffre1h at 2, any chiffre4b greater than 2 goes first; a chiffre4b of
                    ' 1 or 2 puts 2 first.
                    If chiffre4b > chiffre1h Then

                        c6.chiffre5.Text = chiffre4b
                        c6.chiffre6.Text = chiffre1h
                    Else    '########## en fesant le changement de position#####
                        c6.chiffre5.Text = chiffre1h
                        c6.chiffre6.Text = chiffre4b
                    End If
                    c6.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                    mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                    If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                        c6.chiffre5.Text = chiffre4b
                        c6.chiffre6.Text = chiffre1h
                    Else
                        c6.chiffre5.Text = chiffre1h
                        c6.chiffre6.Text = chiffre4b
                    End If
                    c6.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        c6.chiffre5.Text = chiffre4b
                        c6.chiffre6.Text = chiffre1h
                    Else    '########## en fesant le changement de position#####
                        c6.chiffre5.Text = chiffre1h
                        c6.chiffre6.Text = chiffre4b
                    End If
                    c6.signe3.Text = ":"
                End If
            End If

            ' A side not found fills its row with "/" and disables its result box, so only the
            ' rows that have an exercise can be answered.
            If trd1 = 0 Then
                c6.chiffre3.Text = "/"
                c6.chiffre4.Text = "/"
                c6.resultat2.Text = "/"
                c6.resultat2.Enabled = False
            End If
            ' Same handling for the third row when no piece was found above.
            If trh1 = 0 Then
                c6.chiffre5.Text = "/"
                c6.chiffre6.Text = "/"
                c6.resultat3.Text = "/"
                c6.resultat3.Enabled = False

            End If
            ' total is disabled only when both extra rows are missing; with either of them present
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                c6.total.Text = "/"
                c6.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels of each shown row get nombrechiffre followed
            ' by " x". For example, nombrechiffre 3 gives "3 x". Labels of missing rows are left
            ' as they are.
            If chiffremultiple = 1 Then
                c6.m1.Text = nombrechiffre & " x"
                c6.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c6.m3.Text = nombrechiffre & " x"
                    c6.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c6.m5.Text = nombrechiffre & " x"
                    c6.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Arrangement 2 runs only when arrangement 1 did not snap. The piece is tried 30 pixels
        ' left of a placed triangle, facing that triangle's g side.
        If trg1 = 0 Then
            '###################################
            '###les different cas de figure#####
            '###################################

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    ' Same 183-name odd-index scan as arrangement 1, reusing the same loop
                    ' variables.
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle50_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                ' The g suffix is used here because the placed piece's left-facing
                                ' side is the one touched.
                                couleur1 = "coul" + Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Window of ±10 pixels around (ctrl.Left − 30, ctrl.Top). With
                                ' ctrl at Left 100, Top 200, a drop at Left 65, Top 208 gives −5
                                ' and 8, so the piece snaps to Left 70, Top 200.
                                If Me.triangle50_2.Top - ctrl.Top <= 10 And Me.triangle50_2.Top - ctrl.Top >= -10 And Me.triangle50_2.Left - (ctrl.Left - 30) <= 10 And Me.triangle50_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts codes 3 or 4. Any other code rejects the
                                    ' drop, and arrangement 3 is never tried.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes the first row's neighbour number,
                                        ' later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        Me.triangle50_2.Top = ctrl.Top
                                        Me.triangle50_2.Left = ctrl.Left - 30 'décalage normal pour un triangle standard
                                        Me.triangle50_2.Enabled = False
                                        trg2 = 1 'je memorise que le triangle est bien placé sur la case (a,b)
                                        gauche = 1 'je memorise que le triangle a ete mis sur la cote gauche
                                    Else
                                        ' As in arrangement 1, a rejected code moves the piece
                                        ' back and ends the handler without touching Enabled.
                                        With triangle50_2
                                            .Top = triangle50_1.Top
                                            .Left = triangle50_1.Left
                                        End With
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next



            ' Second side for this arrangement: a placed piece exactly 30 pixels further left on
            ' the same row, facing with its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' Left − 30 must equal ctrl2.Left exactly. A piece snapped at
                                    ' Left 70 finds only a placed piece at Left 40 on the same
                                    ' Top.
                                    If Me.triangle50_2.Left - 30 = ctrl2.Left And Me.triangle50_2.Top = ctrl2.Top Then
                                        ' Codes 1 or 4 accept a d side, as in the first search of
                                        ' arrangement 1.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d feeds the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece was disabled by the snap, so it is
                                            ' re-enabled while being sent back.
                                            With triangle50_2
                                                .Top = triangle50_1.Top
                                                .Left = triangle50_1.Left
                                                .Enabled = True
                                            End With
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third side: a placed piece exactly 53 pixels above with the same Left, read through
            ' its b side exactly as in arrangement 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If Me.triangle50_2.Top - 53 = ctrl3.Top And Me.triangle50_2.Left = ctrl3.Left Then
                                        ' All codes 1 to 4 are accepted on a b side.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else    '########## en fesant le changement de position#####

                                            ' A rejected code above undoes the snap, restores
                                            ' Enabled and ends the handler.
                                            With triangle50_2
                                                .Top = triangle50_1.Top
                                                .Left = triangle50_1.Left
                                                .Enabled = True
                                            End With
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Repeats the overlap rejection. It runs even when trg2 is 0, so a drop exactly on a
            ' placed even-index piece stops before arrangement 3 is tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test keeps the snapped triangle50_2 from matching its
                                ' own position.
                                If Me.triangle50_2.Top = ctrl4.Top And Me.triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    With triangle50_2
                                        .Enabled = True
                                        .Top = triangle50_1.Top
                                        .Left = triangle50_1.Left
                                        .Enabled = True
                                    End With
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Form for arrangement 2. Row 1 is chiffre2g against chiffre1d, row 2 is chiffre3d
            ' against chiffre1g, and row 3 is chiffre4b against chiffre1h.
            If trg2 = 1 Then

                Dim c6 As New calculseul()
                c6.Show()
                If operation = 1 Then
                    c6.chiffre1.Text = chiffre2g
                    c6.chiffre2.Text = chiffre1d
                    c6.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Greater-first for subtraction; for example, chiffre2g 8 and chiffre1d 6 show
                    ' 8 - 6.
                    If chiffre2g > chiffre1d Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre1.Text = chiffre2g
                        c6.chiffre2.Text = chiffre1d
                    Else
                        c6.chiffre1.Text = chiffre1d
                        c6.chiffre2.Text = chiffre2g

                    End If
                    c6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Independent 1-or-2 draw for the multiplication order of this row.
                    Randomize()
                    'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                    mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                    If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                        c6.chiffre1.Text = chiffre2g
                        c6.chiffre2.Text = chiffre1d
                    Else
                        c6.chiffre1.Text = chiffre1d
                        c6.chiffre2.Text = chiffre2g
                    End If
                    c6.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre1.Text = chiffre2g
                        c6.chiffre2.Text = chiffre1d
                    Else
                        c6.chiffre1.Text = chiffre1d       '###on echange le plus grand chiffre'
                        c6.chiffre2.Text = chiffre2g
                    End If
                    c6.signe1.Text = ":"

                End If


                ' ##################deuxieme bande###########################
                If trd2 = 1 Then
                    ' Second row only when the left neighbour was found; chiffre3d is paired with
                    ' chiffre1g, which is 5.
                    If operation = 1 Then
                        c6.chiffre3.Text = chiffre3d
                        c6.chiffre4.Text = chiffre1g
                        c6.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' With chiffre1g at 5, a chiffre3d of 4 puts 5 first, giving 5 - 4.
                        If chiffre3d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g       '###on echange le plus grand chiffre'
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                        mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                        If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g       '###on echange le plus grand chiffre'
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = ":"
                    End If

                End If
                '#########################################################################################
                '#########################################################################################
                '#########################################################################################
                If trh2 = 1 Then
                    ' Third row only when the piece above was found, with the same pairing of
                    ' chiffre4b and chiffre1h as arrangement 1.
                    If operation = 1 Then
                        c6.chiffre5.Text = chiffre4b
                        c6.chiffre6.Text = chiffre1h
                        c6.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            c6.chiffre5.Text = chiffre4b
                            c6.chiffre6.Text = chiffre1h
                        Else    '########## en fesant le changement de position#####
                            c6.chiffre5.Text = chiffre1h
                            c6.chiffre6.Text = chiffre4b
                        End If
                        c6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                        mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                        If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                            c6.chiffre5.Text = chiffre4b
                            c6.chiffre6.Text = chiffre1h
                        Else
                            c6.chiffre5.Text = chiffre1h
                            c6.chiffre6.Text = chiffre4b
                        End If
                        c6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            c6.chiffre5.Text = chiffre4b
                            c6.chiffre6.Text = chiffre1h
                        Else    '########## en fesant le changement de position#####
                            c6.chiffre5.Text = chiffre1h
                            c6.chiffre6.Text = chiffre4b
                        End If
                        c6.signe3.Text = ":"
                    End If
                End If
                ' Rows for sides not found are filled with "/" and their result boxes disabled, as
                ' in arrangement 1.
                If trd2 = 0 Then
                    c6.chiffre3.Text = "/"
                    c6.chiffre4.Text = "/"
                    c6.resultat2.Text = "/"
                    c6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c6.chiffre5.Text = "/"
                    c6.chiffre6.Text = "/"
                    c6.resultat3.Text = "/"
                    c6.resultat3.Enabled = False

                End If
                ' total stays enabled if either extra row has an exercise.
                If trd2 = 0 And trh2 = 0 Then
                    c6.total.Text = "/"
                    c6.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule: m1 and m2 are always set, and the
                ' others only for rows that were found.
                If chiffremultiple = 1 Then
                    c6.m1.Text = nombrechiffre & " x"
                    c6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c6.m3.Text = nombrechiffre & " x"
                        c6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c6.m5.Text = nombrechiffre & " x"
                        c6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '###################################################################
        '###################################################################
        '##########################autre figure avec trg3
        '####################################################################
        '####################################################################


        If trg1 = 0 And trg2 = 0 Then
            ' Arrangement 3 runs only when neither earlier arrangement snapped. The piece is tried
            ' 53 pixels below a placed triangle with the same Left, facing that triangle's b side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle50_2.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Window of ±10 pixels around (ctrl.Left, ctrl.Top + 53). With
                                ' ctrl at Top 200, Left 100, a drop at Top 260, Left 96 gives 7
                                ' and −4, so the piece snaps to Top 253, Left 100.
                                If Me.triangle50_2.Top - ctrl.Top - 53 <= 10 And Me.triangle50_2.Top - ctrl.Top - 53 >= -10 And Me.triangle50_2.Left - ctrl.Left <= 10 And Me.triangle50_2.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts every code from 1 to 4; anything else
                                    ' rejects the drop, and no arrangement remains to try.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre2b is the first row's neighbour number, later
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        Me.triangle50_2.Top = ctrl.Top + 53
                                        Me.triangle50_2.Left = ctrl.Left 'decalage vers le bas une bande en moins#######
                                        Me.triangle50_2.Enabled = False
                                        trg3 = 1 'je memorise que le triangle est bien placé sur la case (a,b)
                                    Else
                                        ' A rejected code moves the piece back and ends the
                                        ' handler with Enabled unchanged.
                                        With triangle50_2
                                            .Top = triangle50_1.Top
                                            .Left = triangle50_1.Left
                                        End With
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this arrangement the second side is a neighbour exactly 30 pixels left (its d
            ' side), and the third is a neighbour 30 pixels right (its g side) rather than one
            ' above. So trh3 marks the right-hand neighbour.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If Me.triangle50_2.Left - 30 = ctrl2.Left And Me.triangle50_2.Top = ctrl2.Top Then
                                        ' Codes 1 or 4 accept the left neighbour's d side.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d goes to the second row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A rejected left neighbour undoes the snap and
                                            ' re-enables the piece.
                                            With triangle50_2
                                                .Top = triangle50_1.Top
                                                .Left = triangle50_1.Left
                                                .Enabled = True
                                            End With

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour check: exactly 30 pixels to the right on the same Top, read
            ' through its g side.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If Me.triangle50_2.Left + 30 = ctrl3.Left And Me.triangle50_2.Top = ctrl3.Top Then
                                        ' Codes 3 or 4 accept the g side.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' chiffre4g fills the third row here, paired with
                                            ' chiffre1d; chiffre4b is not used in this
                                            ' arrangement.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A rejected right neighbour undoes the snap, restores
                                            ' Enabled and ends the handler.
                                            With triangle50_2
                                                .Top = triangle50_1.Top
                                                .Left = triangle50_1.Left
                                                .Enabled = True
                                            End With

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            '###########################################################
            '#########le cas ou le trog se met sur socle1##############
            '###########################################################
            For h = 1 To 61
                ' Overlap rejection against placed even-index pieces, as in the two earlier
                ' arrangements.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name exclusion keeps the snapped triangle50_2 from rejecting
                                ' itself.
                                If Me.triangle50_2.Top = ctrl4.Top And Me.triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    With triangle50_2
                                        .Enabled = True
                                        .Top = triangle50_1.Top
                                        .Left = triangle50_1.Left
                                        .Enabled = True
                                    End With
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Form for arrangement 3. Row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d
            ' against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then


                Dim c6 As New calculseul()
                c6.Show()
                If operation = 1 Then
                    c6.chiffre1.Text = chiffre2b
                    c6.chiffre2.Text = chiffre1h
                    c6.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' With chiffre1h at 2, a chiffre2b of 4 shows 4 - 2, while a chiffre2b of 1
                    ' shows 2 - 1.
                    If chiffre2b > chiffre1h Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre1.Text = chiffre2b
                        c6.chiffre2.Text = chiffre1h
                    Else
                        c6.chiffre1.Text = chiffre1h       '###on echange le plus grand chiffre'
                        c6.chiffre2.Text = chiffre2b
                    End If
                    c6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Independent 1-or-2 draw decides which number comes first in this row's
                    ' multiplication.
                    Randomize()
                    'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                    mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                    If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                        c6.chiffre1.Text = chiffre2b
                        c6.chiffre2.Text = chiffre1h
                    Else
                        c6.chiffre1.Text = chiffre1h
                        c6.chiffre2.Text = chiffre2b
                    End If
                    c6.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                        c6.chiffre1.Text = chiffre2b
                        c6.chiffre2.Text = chiffre1h
                    Else
                        c6.chiffre1.Text = chiffre1h       '###on echange le plus grand chiffre'
                        c6.chiffre2.Text = chiffre2b
                    End If
                    c6.signe1.Text = ":"

                End If

                '###############################################################
                'calculs des signes trg3 a trd3
                '###############################################################
                If trd3 = 1 Then

                    ' Second row for the left neighbour, ordered by the same per-operation rules
                    ' as the earlier arrangements.
                    If operation = 1 Then
                        c6.chiffre3.Text = chiffre3d
                        c6.chiffre4.Text = chiffre1g
                        c6.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g       '###on echange le plus grand chiffre'
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                        mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                        If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then                 '##pour ce signe on est oblige de ramener le test avec le plus grand chiffre du haut'

                            c6.chiffre3.Text = chiffre3d
                            c6.chiffre4.Text = chiffre1g
                        Else
                            c6.chiffre3.Text = chiffre1g       '###on echange le plus grand chiffre'
                            c6.chiffre4.Text = chiffre3d
                        End If
                        c6.signe2.Text = ":"


                    End If
                End If
                '###############################################################
                'calculs des signes tro1 a tro2
                '###############################################################
                If trh3 = 1 Then
                    ' Third row for the right neighbour: chiffre4g against chiffre1d (6).
                    If operation = 1 Then
                        c6.chiffre5.Text = chiffre4g
                        c6.chiffre6.Text = chiffre1d
                        c6.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        ' With chiffre1d at 6, a chiffre4g of 9 shows 9 - 6, while one of 3 shows
                        ' 6 - 3.
                        If chiffre4g > chiffre1d Then

                            c6.chiffre5.Text = chiffre4g
                            c6.chiffre6.Text = chiffre1d
                        Else    '########## en fesant le changement de position#####
                            c6.chiffre5.Text = chiffre1d
                            c6.chiffre6.Text = chiffre4g
                        End If
                        c6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'si vous voulez avoir d°autre variantes il suffit de changer le cardinal de la sous-partie entiere
                        mul = Int(2 * Rnd() + 1) 'je génére une valeur entiere pseudo-aleatoire entre 1 et 2
                        If mul = 1 Then 'x indiquent comment ordonner (ou pas) les valeurs issue du generateur aleatoire
                            c6.chiffre5.Text = chiffre4g
                            c6.chiffre6.Text = chiffre1d
                        Else
                            c6.chiffre5.Text = chiffre1d
                            c6.chiffre6.Text = chiffre4g
                        End If
                        c6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            c6.chiffre5.Text = chiffre4g
                            c6.chiffre6.Text = chiffre1d
                        Else    '########## en fesant le changement de position#####
                            c6.chiffre5.Text = chiffre1d
                            c6.chiffre6.Text = chiffre4g
                        End If
                        c6.signe3.Text = ":"
                    End If
                End If
                ' Missing sides are shown as "/" with their result boxes disabled.
                If trd3 = 0 Then
                    c6.chiffre3.Text = "/"
                    c6.chiffre4.Text = "/"
                    c6.resultat2.Text = "/"
                    c6.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c6.chiffre5.Text = "/"
                    c6.chiffre6.Text = "/"
                    c6.resultat3.Text = "/"
                    c6.resultat3.Enabled = False

                End If
                ' total is disabled only when neither neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    c6.total.Text = "/"
                    c6.total.Enabled = False
                End If

                ' Multiplier labels are set for row 1 and for each neighbour row that was found.
                If chiffremultiple = 1 Then
                    c6.m1.Text = nombrechiffre & " x"
                    c6.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c6.m3.Text = nombrechiffre & " x"
                        c6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c6.m5.Text = nombrechiffre & " x"
                        c6.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '###############################################################################
        '###############################################################################
        '###################xxxxxxxXXXXXXXXXXXXXXXXX###################################
        '###############################################################################
        '################################################################################

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No arrangement snapped, either because no placed piece was in range or because no
            ' candidate passed the height test. The piece returns to triangle50_1's position, and
            ' Enabled is not changed.
            With triangle50_2
                .Top = triangle50_1.Top
                .Left = triangle50_1.Left
            End With
        End If

        '############################################################################
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts only drops that passed every check, since each rejection after a snap exits
            ' before this point. compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
