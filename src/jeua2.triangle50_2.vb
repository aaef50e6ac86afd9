' Handles the release of the draggable tile triangle50_2 on Panel1. A right click swaps it for
' triangle50_3. Otherwise the handler tries to snap the tile against an already placed tile in
' three ways, in this order: to the right of that tile, to its left, then below it. Each later way
' is tried only if the earlier ones did not snap. After a snap, the tile's other two sides are
' checked against exactly aligned placed tiles, using edge colours from couleur_triangle and edge
' numbers from chiffrage. A failed colour test, or landing exactly on a disabled even-suffixed
' tile, sends the tile back to triangle50_1's position. A successful placement opens a calculseul
' form with one operand pair per touching side, according to the shared operation value, and
' increments the placed-tile counter.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle50_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_2.MouseUpEvent
        ' The right button hides this tile and brings triangle50_3 to the front. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            triangle50_2.Visible = False
            triangle50_3.Visible = True
            triangle50_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. Any button value other than 1 or 2 leaves it
        ' unchanged but still runs all the snapping logic below.
        If e.button = 1 Then _mouseDown = False

        ' Each attempt has three flags. trg is set when the tile snaps to an anchoring tile, trd
        ' and trh when one of the two other sides finds an aligned neighbour whose colour passes.
        ' Suffix 1 is the right-of attempt, 2 the left-of attempt and 3 the below attempt. The
        ' later blocks decide everything from these flags, so they must be zeroed on every
        ' release.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0


        trg3 = 0
        trd3 = 0
        trh3 = 0

        'resultat apres deplacement
        chiffre1g = 5
        ' With chiffre1g above, these are this tile's own edge numbers: 5 on its g side, 6 on its
        ' d side and 2 on its h side. Each one becomes the partner operand of the number read from
        ' whichever neighbour touches that side.
        chiffre1d = 6
        chiffre1h = 2

        ' Attempt 1 looks for a placed tile with this tile just to its right. Only the odd
        ' suffixes 1, 3 and 5 of triangle1 to triangle61 are considered, which is 183 names. Each
        ' name is found by walking all of Panel1's controls, and a control counts as placed when
        ' it is disabled.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are built as text. For example, a = 12 and b = 3 give triangle12_3, which
                ' is then compared with each control's Name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The release only counts while the tile's Top is above socle1's Top by
                        ' more than triangle1_1's height. A tile dropped lower never snaps in this
                        ' attempt.
                        If Not ctrl.Enabled And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                            'recupere la couleur du triangle cliqué
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 names the candidate's d edge. Mid from character 9 skips
                            ' the eight letters of "triangle", so triangle12_3 gives coul12_3d.
                            ' couleur is tested just after, so the call must follow the
                            ' assignment. It runs for every placed candidate, even ones that are
                            ' not nearby.
                            Call couleur_triangle()
                            ' Snap tolerance is ±10 on both axes around the spot 30 pixels right
                            ' of the candidate. For example, a candidate at Top 100, Left 200 and
                            ' a release at Top 105, Left 236 give differences of 5 and 6, so the
                            ' tile snaps.
                            If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And (triangle50_2.Left - (ctrl.Left + 30) <= 10 And triangle50_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colours 1 and 4 are accepted on the candidate's d edge. Any
                                ' other colour rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then

                                    'chiffre du triangle de droite
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the name in chiffre into chiffred, which is
                                    ' read straight after. That number is kept in chiffre2d as the
                                    ' first operand of the form's first pair.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required, because the
                                    ' neighbour checks below compare positions with = rather than
                                    ' with the ±10 tolerance.
                                    triangle50_2.Top = ctrl.Top
                                    triangle50_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same test used on
                                    ' every other tile. The occupancy scan later has to exclude
                                    ' this tile's own name for that reason.
                                    triangle50_2.Enabled = False
                                    'resultat 

                                    trg1 = 1
                                Else
                                    ' A nearby tile with the wrong colour sends the tile back to
                                    ' triangle50_1's position and ends the handler. The flags stay
                                    ' 0, so no form opens and the counter does not move.
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, this checks for a placed tile exactly 30 pixels to the right at the same
        ' Top. Its g edge must have colour 3 or 4.
        If trg1 = 1 Then

            'test la case droite inferieur droite
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Same naming as above, but with a g suffix, so triangle7_1 gives
                            ' coul7_1g. The colour is looked up before the position test, for
                            ' every placed odd-suffixed tile.
                            If Not ctrl2.Enabled Then
                                'recupere la couleur du triangle d'a coté gauche
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                'verifie si ils sont bien alligné
                                If triangle50_2.Left + 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then
                                    'verifie si les couleurs sont bonnes
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g number becomes the first operand of
                                        ' the form's second pair, paired with this tile's d number
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        'resultat du calcul
                                        trd1 = 1
                                    Else
                                        ' A right-hand neighbour with the wrong colour undoes the
                                        ' snap, re-enables the tile and returns before any form or
                                        ' counter update.
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'test la case inferieur gauche
        If trg1 = 1 Then

            ' The third side checks a placed tile whose Top is exactly 53 less at the same Left,
            ' that is, directly above. Its b edge accepts colours 1 to 4, so only a couleur
            ' outside that range rejects the drop.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                'recupere la couleur du triangle 
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                'verifie si ils sont bien alligné
                                If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then
                                    'verifie si les couleurs sont bonnes
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is shared with the left-of attempt. Here it
                                        ' pairs with this tile's h number chiffre1h in the form's
                                        ' third row.
                                        chiffre4b = chiffreb

                                        'resultat du calcul
                                        trh1 = 1
                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The occupancy check runs whatever the flags are. It looks for a disabled tile with an
        ' even suffix 2, 4 or 6 at exactly the same Top and Left. triangle50_2 itself has an even
        ' suffix and was just disabled at this spot, which is why its own name is excluded.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                ' Landing on an occupied slot undoes the placement and returns
                                ' before the form and counter code.
                                triangle50_2.Enabled = True
                                triangle50_2.Top = triangle50_1.Top
                                triangle50_2.Left = triangle50_1.Left
                                triangle50_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each successful placement, then its
        ' fields are filled while it is already visible.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' The operation codes used here are 1 for +, 2 for -, 3 for x and 4 for :. Subtraction
            ' and division put the larger value first, and multiplication picks the order at
            ' random.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ordering example: chiffre2d = 3 and chiffre1g = 5 show 5 - 3. With equal values
                ' the Else branch runs, so chiffre1g comes first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns values from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2. Randomize reseeds the generator before each draw.
                mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so 6 and 2 show as 6 :
                ' 2 whichever side they came from.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second pair exists only when the right-hand neighbour passed. It shows the
            ' neighbour's g number against this tile's d number, with the same rules per
            ' operation.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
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


            ' The third pair exists only when the tile above passed. It shows that tile's b number
            ' against this tile's h number.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A side with no neighbour gets "/" in both operand boxes and its result box. The
            ' result box is disabled so it cannot be filled in.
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
            ' The total box is disabled only when both extra sides are missing. With at least one,
            ' the total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every shown operand gets a "nombrechiffre x" prefix
            ' label. Rows for missing sides are left without one.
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

        ' Attempt 2 runs only when attempt 1 found no nearby placed tile. It looks for a placed
        ' tile with this tile just to its left.
        If trg1 = 0 Then
            'case a gauche du triangle05_2
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                                'recupere la couleur du triangle cliqué
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target spot is 30 pixels left of the candidate, with ±10
                                ' tolerance. For example, a candidate at Left 200 and a release at
                                ' Left 165 give 165 - 170 = -5, so the tile snaps to Left 170.
                                If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And triangle50_2.Left - (ctrl.Left - 30) <= 10 And triangle50_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's g edge must be colour 3 or 4, the same pair
                                    ' used for g edges in attempt 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        'chiffre du triangle a gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The anchor's g number becomes the first operand, paired
                                        ' with this tile's d number chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle50_2.Top = ctrl.Top
                                        triangle50_2.Left = ctrl.Left - 30
                                        triangle50_2.Enabled = False
                                        'resultat
                                        trg2 = 1
                                        gauche = 1 'sert a la calculette
                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-of snap, this checks for a placed tile exactly 30 pixels further left
            ' at the same Top. Its d edge must be colour 1 or 4, and its number goes into
            ' chiffre3d.
            If trg2 = 1 Then
                'test la case droite superieur droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    'recupere la couleur du triangle d'a coté droit
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    'verifie si ils sont bien alligné
                                    If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then
                                        'verifie si les couleurs sont bonnes
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            'resultat du calcul
                                            trd2 = 1
                                        Else
                                            ' As in attempt 1, a mismatch here undoes the snap,
                                            ' re-enables the tile and stops before the form or
                                            ' counter.
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test la case inferieur gauche
            If trg2 = 1 Then

                ' This is the same above-neighbour check as in attempt 1: exactly 53 higher, same
                ' Left, any b colour from 1 to 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    'recupere la couleur du triangle 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    'verifie si ils sont bien alligné
                                    If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then
                                        'verifie si les couleurs sont bonnes
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            'resultat du calcul
                                            trh2 = 1
                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same occupancy check as after attempt 1, repeated so that a left-of snap onto a
            ' taken slot is undone too.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    triangle50_2.Enabled = True
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    triangle50_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form pairs are the anchor's g number with this tile's d number, the left
            ' neighbour's d number with this tile's g number, and the above neighbour's b number
            ' with this tile's h number.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre2g = 7 and chiffre1d = 6 show 7 - 6.
                    ' Swapping the values would still show 7 - 6.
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
                    mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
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

                ' This row is filled only when the far-left neighbour passed its colour test.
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
                        mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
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


                ' This row is filled only when the tile above passed.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The placeholders and disabling here follow the same rules as in attempt 1, but
                ' use this attempt's flags.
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

                ' The prefix rules are the same as in attempt 1, with this attempt's flags
                ' choosing the rows.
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

        ' Attempt 3 runs only when neither side snap happened. It looks for a placed tile with
        ' this tile directly below it, 53 pixels lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            'case a droite du triangle05_2
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle50_2.Top < socle1.Top - triangle1_1.Height Then
                                'recupere la couleur du triangle cliqué
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, a candidate at Top 100, Left 200 and a release at
                                ' Top 150, Left 197 give 150 - 100 - 53 = -3 and 197 - 200 = -3.
                                ' Both are within ±10, so the tile snaps.
                                If triangle50_2.Top - ctrl.Top - 53 <= 10 And triangle50_2.Top - ctrl.Top - 53 >= -10 And (triangle50_2.Left - ctrl.Left <= 10 And triangle50_2.Left - ctrl.Left >= -10) Then
                                    ' The candidate's b edge accepts any colour from 1 to 4, the
                                    ' same as the above-neighbour checks.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffre du triangle a droite
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the tile exactly 53 below the candidate,
                                        ' so the neighbour checks below can again use exact
                                        ' equality.
                                        triangle50_2.Top = ctrl.Top + 53
                                        triangle50_2.Left = ctrl.Left
                                        triangle50_2.Enabled = False
                                        'resultat
                                        trg3 = 1
                                    Else
                                        ' A colour outside 1 to 4 on the anchor returns the tile
                                        ' to triangle50_1's position and ends the handler.
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'test la case droite superieur droite
            If trg3 = 1 Then
                ' After a below snap, this checks for a placed tile exactly 30 to the left at the
                ' same Top. Its d edge must be colour 1 or 4, and its number goes into chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    'recupere la couleur du triangle d'a coté gauche
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    'verifie si ils sont bien alligné
                                    If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then
                                        'verifie si les couleurs sont bonnes
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            'resultat du calcul
                                            trd3 = 1
                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'test la case superieur gauche 
            If trg3 = 1 Then

                ' This checks for a placed tile exactly 30 to the right at the same Top. Its g
                ' edge must be colour 3 or 4, and its number goes into chiffre4g with trh3 set.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    'recupere la couleur du triangle d'a coté gauche
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    'verifie si ils sont bien alligné
                                    If triangle50_2.Left + 30 = ctrl3.Left And triangle50_2.Top = ctrl3.Top Then
                                        'verifie si les couleurs sont bonnes
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            'resultat du calcul
                                            trh3 = 1
                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check as in the first two attempts, undoing a below snap onto a
            ' taken slot.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    triangle50_2.Enabled = True
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    triangle50_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form pairs are the anchor's b number with this tile's h number, the left
            ' neighbour's d number with this tile's g number, and the right neighbour's g number
            ' with this tile's d number.
            If trg3 = 1 Then
                'resultat du calcul
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre2b = 1 and chiffre1h = 2 show 2 - 1, because
                    ' the Else branch puts chiffre1h first.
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
                    mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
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

                ' This row is filled only when the left neighbour passed.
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
                        mul = Int(2 * Rnd() + 1) 'multiplication aleatoire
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

                ' This row is filled only when the right neighbour passed. Its operands are
                ' chiffre4g and this tile's d number.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Missing sides get "/" and disabled result boxes, decided by this attempt's
                ' flags.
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
                ' The prefix labels follow the same rule as in the other two attempts.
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
        ' When no attempt snapped, the tile goes back to triangle50_1's position. It stays
        ' enabled, because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_2.Top = triangle50_1.Top
            triangle50_2.Left = triangle50_1.Left
        End If
        ' Any successful placement that reaches this point adds one to compteurtriangle and shows
        ' the new count in compteur. Every failure path exits earlier, so the count never moves
        ' for them.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
