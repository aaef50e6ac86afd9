' Handles the release of the draggable triangle piece triangle51_6 on the Panel1 board. It tries
' to lock the piece beside an already placed triangle, checks the edges that meet by their colour
' codes, and opens an arithmetic exercise window built from the numbers on those edges. A drop is
' tried in three modes in turn: with the piece to the right of a placed triangle, to its left, or
' below it. Each later mode runs only when the earlier ones found no match, and each snaps within
' a 10 pixel tolerance, looks for further neighbours at exact 30 or 53 pixel offsets, then rejects
' the drop if a placed even-numbered triangle already occupies the spot. The code shares
' class-level fields with couleur_triangle and chiffrage: it sets couleur1 or chiffre before each
' call and reads couleur, chiffreg, chiffred or chiffreb right after.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection path puts triangle51_6 back at triangle51_1's Top and Left and leaves with
    ''' Exit Sub, so no calculseul window opens and compteurtriangle does not change. At most one of
    ''' trg1, trg2 and trg3 can end up 1, because mode two runs only when trg1 is 0 and mode three
    ''' only when both are 0, and that flag decides which window is built.
    ''' </summary>
    Private Sub triangle51_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_6.MouseUpEvent
        ' A right click shows triangle51_1 in place of triangle51_6 and brings it above the other
        ' controls. The handler returns after the right button, so the fit checks below do not run
        ' in that case.
        If e.button = 2 Then
            triangle51_6.Visible = False
            triangle51_1.Visible = True
            triangle51_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other button except the right one still runs
        ' every fit check below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on each release, so a match from the previous drop cannot
        ' leak into this drop's window or counter.
        trg1 = 0 'variable qui indique si un triangle de la rangée de gauche s'adapte
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for triangle51_6's own edges in this handler. In every mode chiffre1g is
        ' paired with a neighbour's d edge, chiffre1d with a neighbour's g edge, and chiffre1h
        ' with a neighbour's b edge.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 5
        'triangles avec un axe de symétrie en haut
        a = 1
        ' Mode one scans the names triangle1_1 to triangle61_5 with odd suffixes only (b takes 1,
        ' 3 and 5), which is 183 names, and walks every control in Panel1 for each one.
        While a <= 61
            b = 1
            While b <= 5
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A candidate must be disabled, which is how this handler marks a locked
                    ' piece. triangle51_6 must also sit higher than the base by more than one
                    ' triangle height: with socle1.Top at 500 and a height of 50, its Top must be
                    ' under 450.
                    If (ctrl.Name = triangle And ctrl.Enabled = False And triangle51_6.Top < (socle1.Top - triangle1_1.Height)) Then

                        ' Mid from position 9 skips the eight letters of "triangle", so for
                        ' triangle12_3 couleur1 becomes coul12_3d.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'Selectionner la ou les couleurs des triangles pour un calcul
                        ' The test below reads couleur right after this call, so couleur1 has to
                        ' be assigned first.
                        couleur_triangle()
                        ' The drop counts as near when triangle51_6 lies within 10 pixels, both
                        ' ways, of the spot 30 pixels right of the candidate at the same Top. With
                        ' the candidate at Left 200, Top 100 and the piece at Left 236, Top 95,
                        ' the differences are 6 and -5, so it qualifies.
                        If ((triangle51_6.Top - ctrl.Top) <= 10 And (triangle51_6.Top - ctrl.Top) >= -10 And (triangle51_6.Left - (ctrl.Left + 30)) <= 10 And (triangle51_6.Left - (ctrl.Left + 30)) >= -10) Then
                            ' Any couleur from 1 to 4 accepts the candidate's d edge; any other
                            ' value ends the whole handler at once, even if another placed
                            ' triangle further on would have fitted.
                            If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage runs with chiffre naming the same edge as couleur1,
                                ' and the number is taken from chiffred and kept in chiffre2d for
                                ' the first exercise line.
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping to the exact offset lets the neighbour searches below
                                ' compare positions with = instead of a tolerance. The scan keeps
                                ' going after a match, so later candidates are tested against the
                                ' snapped position.
                                triangle51_6.Top = ctrl.Top
                                triangle51_6.Left = ctrl.Left + 30
                                ' Disabling matches the test every scan here applies to placed
                                ' pieces; the overlap check below excludes triangle51_6 by name
                                ' for that reason.
                                triangle51_6.Enabled = False
                                trg1 = 1
                            Else
                                ' The rejected piece returns to triangle51_1's position, and the
                                ' handler ends before any window or counter update.
                                triangle51_6.Top = triangle51_1.Top
                                triangle51_6.Left = triangle51_1.Left
                                Exit Sub
                            End If
                        End If
                    End If

                Next
                ' Stepping by 2 keeps this scan to suffixes 1, 3 and 5; even suffixes are looked
                ' at only in the overlap check.
                b += 2
            End While
            a += 1
        End While
        ' With the piece locked, look for a placed triangle exactly 30 pixels to its right on the
        ' same Top; its g edge becomes the second exercise line.
        If trg1 = 1 Then
            c = 1
            While c <= 61
                d = 1
                While d <= 5
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If (ctrl2.Enabled = False) Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'Selectionner la ou les couleurs des triangles pour un calcul
                                couleur_triangle()
                                ' Exact equality is enough here because the piece was snapped to
                                ' whole offsets; a neighbour one pixel off is simply not counted.
                                If ((triangle51_6.Left + 30) = ctrl2.Left And triangle51_6.Top = ctrl2.Top) Then
                                    ' Only couleur 1 or 4 is accepted on this g edge. A mismatch
                                    ' undoes the whole drop and re-enables the piece, since it was
                                    ' disabled when it snapped.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d += 2
                End While
                c += 1
            End While
        End If
        ' Look for a placed triangle exactly 53 pixels above the snapped piece at the same Left;
        ' its b edge feeds the third exercise line.
        If trg1 = 1 Then
            f = 1
            While f <= 61
                g = 1
                While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then

                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'Selectionner la ou les couleurs des triangles pour un calcul
                                couleur_triangle()
                                If ((triangle51_6.Top - 53) = ctrl3.Top And triangle51_6.Left = ctrl3.Left) Then
                                    ' The b edge accepts only couleur 3 or 4. With couleur 1 here
                                    ' the piece goes back and the handler ends, even though the
                                    ' sideways matches already stood.
                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                    g += 2
                End While
                f += 1
            End While
        End If
        ' The overlap check runs whether or not mode one snapped. It scans the even suffixes 2, 4
        ' and 6 for a placed triangle at exactly the same Top and Left as triangle51_6.
        h = 1
        While h <= 61
            i = 2
            While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' The name test stops the piece from matching itself: a snapped
                            ' triangle51_6 is disabled, and its suffix 6 is inside this scan.
                            If (triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6") Then
                                ' Finding such a triangle undoes the snap and exits before the
                                ' window opens, so the edge numbers read earlier in this run are
                                ' never shown.
                                triangle51_6.Enabled = True
                                triangle51_6.Top = triangle51_1.Top
                                triangle51_6.Left = triangle51_1.Left
                                triangle51_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i += 2
            End While
            h += 1
        End While

        ' Builds the exercise window for mode one. Each line pairs one neighbour edge number with
        ' the matching fixed number of triangle51_6.
        If trg1 = 1 Then
            'message 1 calculs 
            Dim calculseul1 As New calculseul
            ' The window is shown before its labels are filled; the assignments below update it
            ' while it is already visible.
            calculseul1.Show()
            ' operation picks the sign. 1 adds in a fixed order, 2 and 4 put the larger number
            ' first, and 3 picks the order at random. With chiffre2d at 3 under operation 2, the
            ' first line reads 3 - 1.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two numbers are equal the Else branch runs, which gives the same line
                ' either way.
                If (chiffre2d > chiffre1g) Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int keeps 1
                ' or 2, each about half the time. Randomize reseeds from the system timer first.
                mul = CInt(Int(2 * Rnd() + 1))
                If (mul = 1) Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If (chiffre2d > chiffre1g) Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second line is filled only when the right-hand neighbour matched; otherwise its
            ' fields are set to / further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1d is 4, so a neighbour number of 6 gives 6 - 4, while 2 gives 4 - 2.
                    If (chiffre3g > chiffre1d) Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre3g > chiffre1d) Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third line uses the neighbour above, paired with chiffre1h, which is 5 in this
            ' handler. A neighbour number of 5 takes the Else branch and reads 5 - 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4b > chiffre1h) Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre4b > chiffre1h) Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            If trd1 = 0 Then ' donc si on n'a pas trouvé le troisieme triangle alors
                'on masque les chiffres et resultats
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                ' Disabling resultat2 as well as writing / keeps that answer box out of use for
                ' the missing line.
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then ' donc si on n'a pas trouvé le cinquieme triangle alors 
                'on masque les chiffres et resultats
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is switched off only when both extra lines are missing, so a single extra line
            ' is enough to keep it in use.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix built from
            ' nombrechiffre: with nombrechiffre at 3, the labels read 3 x. m3 to m6 are set only
            ' for lines that were filled, so the / lines get no prefix from here.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Mode two runs only when mode one found nothing. It tries to place triangle51_6 30 pixels
        ' left of a placed triangle and reads that triangle's g edge.
        If trg1 = 0 Then  'triangles avec un axe de symétrie en haut
            a = 1
            While a <= 61
                b = 1
                While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then

                            ' Same gate as mode one: the candidate must be placed, and the piece
                            ' must be above the base by more than one triangle height.
                            If (ctrl.Enabled = False And triangle51_6.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'Selectionner la ou les couleurs des triangles pour un calcul
                                couleur_triangle()
                                ' The tolerance works as in mode one but around ctrl.Left - 30. A
                                ' candidate at Left 200, Top 100 accepts a drop at Left 165, Top
                                ' 108, because the differences are -5 and 8.
                                If ((triangle51_6.Top - ctrl.Top) <= 10 And (triangle51_6.Top - ctrl.Top) >= -10 And (triangle51_6.Left - (ctrl.Left - 30)) <= 10 And (triangle51_6.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' The g edge accepts only couleur 1 or 4, and the accepted
                                    ' number goes to chiffre2g to pair with chiffre1d.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_6.Top = ctrl.Top
                                        triangle51_6.Left = ctrl.Left - 30
                                        triangle51_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A colour mismatch here ends the handler, so mode three
                                        ' is never tried for this drop.
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b += 2
                End While
                a += 1
            End While
            ' With the piece locked, a placed triangle exactly 30 pixels further left on the same
            ' Top gives its d edge, accepted for couleur 1 to 4, for the second line.
            If trg2 = 1 Then
                c = 1
                While c <= 61
                    d = 1
                    While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Selectionner la ou les couleurs des triangles pour un calcul
                                    couleur_triangle()
                                    If ((triangle51_6.Left - 30) = ctrl2.Left And triangle51_6.Top = ctrl2.Top) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d += 2
                    End While
                    c += 1
                End While
            End If
            ' The neighbour above sits 53 pixels higher at the same Left, as in mode one, and uses
            ' the same b edge rule of couleur 3 or 4 and the same chiffre4b.
            If trg2 = 1 Then
                f = 1
                While f <= 61
                    g = 1
                    While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'Selectionner la ou les couleurs des triangles pour un calcul
                                    couleur_triangle()
                                    If ((triangle51_6.Top - 53) = ctrl3.Top And triangle51_6.Left = ctrl3.Left) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g += 2
                    End While
                    f += 1
                End While
            End If
            ' Same overlap check as in mode one; it runs here only on the mode-two path, after
            ' whatever snap that mode made.
            h = 1
            While h <= 61
                i = 2
                While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6") Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i += 2
                End While
                h += 1
            End While
            ' Mode two's window pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and
            ' chiffre4b with chiffre1h, using the same sign rules as the first window. Under
            ' operation 1 with chiffre2g at 2, the first line reads 2 + 4.
            If trg2 = 1 Then
                'message 2 calculs 
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2g > chiffre1d) Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' chiffre1g is 1, so any neighbour number above 1 is written first under
                        ' subtraction.
                        If (chiffre3d > chiffre1g) Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4b > chiffre1h) Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4b > chiffre1h) Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' The missing-line handling matches the first window: / in both operands and the
                ' answer box, and that box disabled.
                If trd2 = 0 Then ' donc si on n'a pas trouvé le troisieme triangle alors
                    'on masque les chiffres et resultats
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then ' donc si on n'a pas trouvé le cinquieme triangle alors 
                    'on masque les chiffres et resultats
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The prefixes follow the same rule as in the first window, limited to the lines
                ' that mode two filled.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Mode three runs only when neither sideways mode matched. It tries to place triangle51_6
        ' 53 pixels below a placed triangle and reads that triangle's b edge.
        If (trg1 = 0 And trg2 = 0) Then
            'triangles avec un axe de symétrie en bas
            a = 1
            While a <= 61
                b = 1
                While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And triangle51_6.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'Selectionner la ou les couleurs des triangles pour un calcul
                                couleur_triangle()
                                ' The vertical difference subtracts the 53 pixel offset first.
                                ' With the candidate at Top 100 and the piece at Top 160, 160 -
                                ' 100 - 53 is 7, inside the 10 pixel band, and Left must also be
                                ' within 10 of the candidate's Left.
                                If ((triangle51_6.Top - ctrl.Top - 53) <= 10 And (triangle51_6.Top - ctrl.Top - 53) >= -10 And (triangle51_6.Left - ctrl.Left) <= 10 And (triangle51_6.Left - ctrl.Left) >= -10) Then
                                    ' couleur 3 or 4 accepts the b edge, and the number goes to
                                    ' chiffre2b to pair with chiffre1h.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 pixels lower at the
                                        ' same Left, so the side searches below can use exact
                                        ' offsets.
                                        triangle51_6.Top = ctrl.Top + 53
                                        triangle51_6.Left = ctrl.Left
                                        triangle51_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b += 2
                End While
                a += 1
            End While
            ' Once locked below, a placed triangle 30 pixels to the left at the same Top gives its
            ' d edge (couleur 1 to 4) as chiffre3d for the second line.
            If trg3 = 1 Then
                c = 1
                While c <= 61
                    d = 1
                    While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Selectionner la ou les couleurs des triangles pour un calcul
                                    couleur_triangle()
                                    If ((triangle51_6.Left - 30) = ctrl2.Left And triangle51_6.Top = ctrl2.Top) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d += 2
                    End While
                    c += 1
                End While
            End If
            ' A placed triangle 30 pixels to the right at the same Top gives its g edge (couleur 1
            ' or 4) as chiffre4g. In this mode the third line therefore comes from the side, not
            ' from above.
            If trg3 = 1 Then
                f = 1
                While f <= 61
                    g = 1
                    While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'Selectionner la ou les couleurs des triangles pour un calcul
                                    couleur_triangle()
                                    If ((triangle51_6.Left + 30) = ctrl3.Left And triangle51_6.Top = ctrl3.Top) Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g += 2
                    End While
                    f += 1
                End While
            End If
            ' Same overlap check, run only on the mode-three path.
            h = 1
            While h <= 61
                i = 2
                While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6") Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i += 2
                End While
                h += 1
            End While
            ' Mode three's window pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and
            ' chiffre4g with chiffre1d. Under operation 4 with chiffre2b at 10, the first line
            ' reads 10 : 5.
            If trg3 = 1 Then
                'message 3 calculs 
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2b > chiffre1h) Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2b > chiffre1h) Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Here trh3 marks the right-hand neighbour, so the third line shows chiffre4g
                ' against chiffre1d, which is 4.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4g > chiffre1d) Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4g > chiffre1d) Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then ' donc si on n'a pas trouvé le troisieme triangle alors
                    'on masque les chiffres et resultats
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then ' donc si on n'a pas trouvé le cinquieme triangle alors 
                    'on masque les chiffres et resultats
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                ' As in the other windows, total is disabled only when neither extra line was
                ' found.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode matched, so the piece goes back to triangle51_1's position. Enabled is left as
        ' it is because nothing snapped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_6.Top = triangle51_1.Top
            triangle51_6.Left = triangle51_1.Left
        End If
        ' A drop that got through every check raises the counter by one, whichever mode matched.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            ' compteur shows the new count, with the number converted to text on assignment.
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
