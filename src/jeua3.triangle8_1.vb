' Handles a mouse release on the triangle8_1 piece. It tries to snap the piece next to an already
' placed piece whose touching edge colour matches, then opens a calculseul form that pairs the
' numbers on the touching edges. Three placements are tried in order: to the right of a piece, to
' its left, and 53 pixels above it. Each placement then checks further neighbours and runs an
' overlap scan. The trg/trd/trh flags and chiffre values, which are not declared in this handler,
' carry scan results to the form-filling code and the counter. Every rejection returns the piece
' to triangle8_2's position, and disabling a piece is how the scans recognise that it has been
' placed.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle8_1. The piece's Top and Left at that moment are
    ''' what every snap test measures against. The outcome shows only in where the piece ends up,
    ''' its Enabled state, the counter and any calculseul form that is opened.
    ''' </summary>
    Private Sub triangle8_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_1.MouseUpEvent
        'les triangles vont se positionner automatiquement avec bon calage
        Dim calculstriangle As calculseul
        Dim calculstriangle2 As calculseul
        Dim calculstriangle3 As calculseul
        ' Button 2 is the right button. It swaps triangle8_1 for triangle8_2, and the handler leaves
        ' without trying a snap afterwards.
        If e.button = 2 Then
            triangle8_1.Visible = False
            triangle8_2.Visible = True
            triangle8_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Other buttons, apart from 2, still reach the
        ' snap logic with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are shared beyond this handler, so they are cleared on every release.
        ' trgN says placement mode N snapped; trdN and trhN say that mode also matched a side or
        ' lower neighbour. The form-filling and counter code read them at the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers for this piece's own edges. 1 is paired with a left
        ' neighbour's d number, 2 with a right neighbour's g number, and 7 with the h number of
        ' the piece below or under it.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1b = 7

        ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes only. Each name
        ' is found by walking all of Panel1.Controls, so the scan costs 183 names times the number
        ' of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as neighbours, the same state this handler
                        ' gives triangle8_1 when it snaps. A candidate must also sit more than one
                        ' triangle height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Builds the colour key from the name's tail after "triangle" plus a
                            ' side letter, where Chr(100) is "d". Example: triangle12_4 gives Mid
                            ' = "12_4", so couleur1 = "coul12_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + Chr(100)
                            ' couleur is tested right after this call, so the call has to come
                            ' after couleur1 is set and before the test.
                            couleur_triangle()
                            'on calcule si le triangle selectionne est superpose
                            'le point rouge est pour le reperage des excedents
                            If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And ((triangle8_1.Left) - ((ctrl.Left) + 30)) <= 10 And ((triangle8_1.Left) - ((ctrl.Left) + 30)) >= -10 Then
                                ' The test above accepts a drop within 10 pixels each way of the
                                ' slot 30 pixels right of the candidate. Example: a candidate at
                                ' Left 200, Top 100 and the piece at 232, 105 give offsets 2 and
                                ' 5, so it snaps to 230, 100. The candidate's d edge must then
                                ' have colour 2 or 4; colour 4 passes every edge test in this
                                ' handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and chiffred is read
                                    ' just after chiffrage runs; that value is the number paired
                                    ' with chiffre1g in row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + Chr(100)
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The position is set exactly because the neighbour tests
                                    ' below use exact equality, not the 10-pixel tolerance.
                                    triangle8_1.Top = ctrl.Top
                                    triangle8_1.Left = ctrl.Left + 30
                                    ' Marks triangle8_1 as placed. Because the position was
                                    ' snapped first, any later candidate in this scan is measured
                                    ' from the snapped spot.
                                    triangle8_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece in the right spot with the wrong colour goes back to
                                    ' where triangle8_2 is. The handler then leaves at once,
                                    ' skipping the other two modes and the counter.
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'le triangle droit doit se caller a droite du sommet gauche
        If trg1 = 1 Then
            ' Right-neighbour check for mode 1: a placed piece exactly 30 pixels right at the same
            ' Top must show colour 3 or 4 on its g edge (Chr(103) is "g"). Its number becomes
            ' chiffre3g and is paired with chiffre1d in row 2.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + Chr(103)
                                couleur_triangle()
                                ' No tolerance here. For example, with the piece snapped to Left
                                ' 230, a neighbour at Left 231 is simply ignored rather than
                                ' rejected.
                                If triangle8_1.Left + 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + Chr(103)
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole snap. The piece
                                        ' returns to triangle8_2's position and is enabled again,
                                        ' so it no longer counts as placed.
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' Lower-neighbour check: a placed piece exactly 53 pixels below at the same Left must
            ' have colour 1 or 4 on its h edge (Chr(104)). For example, a piece at Top 100 looks
            ' for Top 153. The number goes into chiffre4h and is paired with chiffre1b in row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + Chr(104)
                                couleur_triangle()
                                If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + Chr(104)
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a wrong lower colour
                                        ' restores the piece to triangle8_2's spot, re-enables it
                                        ' and stops before any form opens.
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle est caller en trg sans problemes
        'il faut verifier si il y a du vide sur la pyramide
        For h = 1 To 61
            ' Overlap scan over odd-suffix pieces: if another placed one sits at exactly the same
            ' Top and Left, the drop is undone. triangle8_1 is excluded by name because it is
            ' itself disabled after snapping. The scan runs even when mode 1 did not snap, testing
            ' the piece where it was dropped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                ' Enabled is set True both before and after the move, so the piece
                                ' ends enabled and at triangle8_2's position either way.
                                triangle8_1.Enabled = True
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left
                                triangle8_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ''''jusqu'a present triangle au premier niveau si aucun probleme'''''
        ''''maintenant on realise le calage pour le triangle droit'''''

        'trg1=1 donc il va y avoir un calage pour les triangles droits
        If trg1 = 1 Then
            ' The form is created only when mode 1 snapped. Show returns without waiting, so every
            ' field below is filled while the form is already on screen.
            calculstriangle = New calculseul
            calculstriangle.Show()
            '''''''''on doit mettre en place les resultats triangle gauche et droit'''''
            '''''triangle gauche=trg est toujours superieur au triangle droit'''
            If operation = 1 Then
                calculstriangle.chiffre1.Text = chiffre2d
                calculstriangle.chiffre2.Text = chiffre1g
                calculstriangle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger number first keeps the difference non-negative. On equal
                ' values the Else branch runs, which places an equal number first anyway. Example:
                ' chiffre2d 5 and chiffre1g 1 show "5 - 1".
                If chiffre2d > chiffre1g Then
                    calculstriangle.chiffre1.Text = chiffre2d
                    calculstriangle.chiffre2.Text = chiffre1g
                Else
                    calculstriangle.chiffre1.Text = chiffre1g
                    calculstriangle.chiffre2.Text = chiffre2d
                End If
                calculstriangle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) is 1 or 2 because Rnd lies
                ' in [0, 1). Example: Rnd 0.7 gives Int(2.4) = 2, which puts this piece's number
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculstriangle.chiffre1.Text = chiffre2d
                    calculstriangle.chiffre2.Text = chiffre1g
                Else
                    calculstriangle.chiffre1.Text = chiffre1g
                    calculstriangle.chiffre2.Text = chiffre2d
                End If
                calculstriangle.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    calculstriangle.chiffre1.Text = chiffre2d
                    calculstriangle.chiffre2.Text = chiffre1g
                Else
                    calculstriangle.chiffre1.Text = chiffre1g
                    calculstriangle.chiffre2.Text = chiffre2d
                End If
                calculstriangle.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same sign and order rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculstriangle.chiffre3.Text = chiffre3g
                    calculstriangle.chiffre4.Text = chiffre1d
                    calculstriangle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculstriangle.chiffre3.Text = chiffre3g
                        calculstriangle.chiffre4.Text = chiffre1d
                    Else
                        calculstriangle.chiffre3.Text = chiffre1d
                        calculstriangle.chiffre4.Text = chiffre3g
                    End If
                    calculstriangle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculstriangle.chiffre3.Text = chiffre3g
                        calculstriangle.chiffre4.Text = chiffre1d
                    Else
                        calculstriangle.chiffre3.Text = chiffre1d
                        calculstriangle.chiffre4.Text = chiffre3g
                    End If
                    calculstriangle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculstriangle.chiffre3.Text = chiffre3g
                        calculstriangle.chiffre4.Text = chiffre1d
                    Else
                        calculstriangle.chiffre3.Text = chiffre1d
                        calculstriangle.chiffre4.Text = chiffre3g
                    End If
                    calculstriangle.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the lower neighbour matched, pairing chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculstriangle.chiffre5.Text = chiffre4h
                    calculstriangle.chiffre6.Text = chiffre1b
                    calculstriangle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculstriangle.chiffre5.Text = chiffre4h
                        calculstriangle.chiffre6.Text = chiffre1b
                    Else
                        calculstriangle.chiffre5.Text = chiffre1b
                        calculstriangle.chiffre6.Text = chiffre4h
                    End If
                    calculstriangle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculstriangle.chiffre5.Text = chiffre4h
                        calculstriangle.chiffre6.Text = chiffre1b
                    Else
                        calculstriangle.chiffre5.Text = chiffre1b
                        calculstriangle.chiffre6.Text = chiffre4h
                    End If
                    calculstriangle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculstriangle.chiffre5.Text = chiffre4h
                        calculstriangle.chiffre6.Text = chiffre1b
                    Else
                        calculstriangle.chiffre5.Text = chiffre1b
                        calculstriangle.chiffre6.Text = chiffre4h
                    End If
                    calculstriangle.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both number boxes and its answer box. The
            ' answer box is also disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculstriangle.chiffre3.Text = "/"
                calculstriangle.chiffre4.Text = "/"
                calculstriangle.resultat2.Text = "/"
                calculstriangle.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculstriangle.chiffre5.Text = "/"
                calculstriangle.chiffre6.Text = "/"
                calculstriangle.resultat3.Text = "/"
                calculstriangle.resultat3.Enabled = False
            End If
            ' When only row 1 is in use, the total box also shows "/" and is disabled, since there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculstriangle.total.Text = "/"
                calculstriangle.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row's number labels get nombrechiffre followed
            ' by " x"; for example, nombrechiffre 3 gives "3 x". Labels for rows 2 and 3 change
            ' only when those rows are in use.
            If chiffremultiple = 1 Then
                calculstriangle.m1.Text = nombrechiffre & " x"
                calculstriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculstriangle.m3.Text = nombrechiffre & " x"
                    calculstriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculstriangle.m5.Text = nombrechiffre & " x"
                    calculstriangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '''''à present on va placer les éventuels triangles gauches''''
        If trg1 = 0 Then
            'on re-scanne la zone pour voir si il y a trg
            For a = 1 To 61
                ' Mode 2, tried only when mode 1 did not snap, places the piece to the left of a
                ' placed piece. The drop must be within 10 pixels of the slot 30 pixels left of
                ' the candidate, and the candidate's g edge must have colour 3 or 4.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + Chr(103)
                                couleur_triangle()
                                'on calcule si le triangle gauche est superpose
                                'le point rouge est pour le reperage des excedents
                                If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And ((triangle8_1.Left) - ((ctrl.Left) - 30)) <= 10 And ((triangle8_1.Left) - ((ctrl.Left) - 30)) >= -10 Then
                                    ' Example for the tolerance test above: a candidate at Left
                                    ' 200 with the piece at 172 gives an offset of 2, so the piece
                                    ' snaps to Left 170 at the candidate's Top.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + Chr(103)
                                        chiffrage()
                                        ' The candidate's g number, paired with chiffre1d in row 1
                                        ' of the mode 2 form.
                                        chiffre2g = chiffreg
                                        triangle8_1.Top = ctrl.Top
                                        triangle8_1.Left = ctrl.Left - 30
                                        triangle8_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'le triangle droit doit se caller a droite du sommet gauche
            If trg2 = 1 Then
                ' Mode 2 checks the opposite side. A placed piece exactly 30 pixels to the left at
                ' the same Top must show colour 2 or 4 on its d edge, and its chiffre3d is then
                ' paired with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + Chr(100)
                                    couleur_triangle()
                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + Chr(100)
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                ' Same lower-neighbour rule as mode 1: 53 pixels below, with colour 1 or 4 on the
                ' h edge. The number goes into the same shared chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + Chr(104)
                                    couleur_triangle()
                                    If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + Chr(104)
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' A rejected neighbour here also restores and
                                            ' re-enables the piece, so a failed mode 2 never falls
                                            ' through to mode 3.
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle est caller en trg sans problemes
            'il faut verifier si il y a du vide sur la pyramide
            For h = 1 To 61
                ' Same overlap scan as mode 1. It also runs when mode 2 did not snap, testing the
                ' dropped position before mode 3 is tried.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'trg2=1 donc il va y avoir un calage pour les triangles droits
            If trg2 = 1 Then
                ' The mode 2 form is filled row by row like mode 1's, but the g and d roles swap
                ' in rows 1 and 2.
                calculstriangle2 = New calculseul
                calculstriangle2.Show()
                '''''''''on doit mettre en place les resultats triangle gauche et droit'''''
                '''''triangle gauche=trg est toujours superieur au triangle droit'''
                If operation = 1 Then
                    ' Row 1 pairs the right-hand candidate's g number with this piece's d number.
                    calculstriangle2.chiffre1.Text = chiffre2g
                    calculstriangle2.chiffre2.Text = chiffre1d
                    calculstriangle2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculstriangle2.chiffre1.Text = chiffre2g
                        calculstriangle2.chiffre2.Text = chiffre1d
                    Else
                        calculstriangle2.chiffre1.Text = chiffre1d
                        calculstriangle2.chiffre2.Text = chiffre2g
                    End If
                    calculstriangle2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculstriangle2.chiffre1.Text = chiffre2g
                        calculstriangle2.chiffre2.Text = chiffre1d
                    Else
                        calculstriangle2.chiffre1.Text = chiffre1d
                        calculstriangle2.chiffre2.Text = chiffre2g
                    End If
                    calculstriangle2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculstriangle2.chiffre1.Text = chiffre2g
                        calculstriangle2.chiffre2.Text = chiffre1d
                    Else
                        calculstriangle2.chiffre1.Text = chiffre1d
                        calculstriangle2.chiffre2.Text = chiffre2g
                    End If
                    calculstriangle2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, again larger-first
                ' for "-" and ":".
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculstriangle2.chiffre3.Text = chiffre3d
                        calculstriangle2.chiffre4.Text = chiffre1g
                        calculstriangle2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculstriangle2.chiffre3.Text = chiffre3d
                            calculstriangle2.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle2.chiffre3.Text = chiffre1g
                            calculstriangle2.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculstriangle2.chiffre3.Text = chiffre3d
                            calculstriangle2.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle2.chiffre3.Text = chiffre1g
                            calculstriangle2.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculstriangle2.chiffre3.Text = chiffre3d
                            calculstriangle2.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle2.chiffre3.Text = chiffre1g
                            calculstriangle2.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the lower neighbour exactly as in mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculstriangle2.chiffre5.Text = chiffre4h
                        calculstriangle2.chiffre6.Text = chiffre1b
                        calculstriangle2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculstriangle2.chiffre5.Text = chiffre4h
                            calculstriangle2.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle2.chiffre5.Text = chiffre1b
                            calculstriangle2.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculstriangle2.chiffre5.Text = chiffre4h
                            calculstriangle2.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle2.chiffre5.Text = chiffre1b
                            calculstriangle2.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculstriangle2.chiffre5.Text = chiffre4h
                            calculstriangle2.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle2.chiffre5.Text = chiffre1b
                            calculstriangle2.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle2.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total get the same "/" placeholders and disabled answer
                ' boxes as in mode 1.
                If trd2 = 0 Then
                    calculstriangle2.chiffre3.Text = "/"
                    calculstriangle2.chiffre4.Text = "/"
                    calculstriangle2.resultat2.Text = "/"
                    calculstriangle2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculstriangle2.chiffre5.Text = "/"
                    calculstriangle2.chiffre6.Text = "/"
                    calculstriangle2.resultat3.Text = "/"
                    calculstriangle2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculstriangle2.total.Text = "/"
                    calculstriangle2.total.Enabled = False
                End If
                ' The optional " x" prefixes follow the same row-by-row rule as in mode 1.
                If chiffremultiple = 1 Then
                    calculstriangle2.m1.Text = nombrechiffre & " x"
                    calculstriangle2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculstriangle2.m3.Text = nombrechiffre & " x"
                        calculstriangle2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculstriangle2.m5.Text = nombrechiffre & " x"
                        calculstriangle2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        If trg1 = 0 And trg2 = 0 Then
            'on re-scanne la zone pour voir si il y a trg
            For a = 1 To 61
                ' Mode 3, tried only when neither side mode snapped, drops the piece on top of a
                ' placed piece. The piece must be within 10 pixels of the spot 53 pixels above the
                ' candidate, whose h edge must have colour 1 or 4. Example: a candidate at Top
                ' 200, Left 100 with the piece at Top 150, Left 103 gives offsets 3 and 3, so it
                ' snaps to Top 147, Left 100.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + Chr(104)
                                couleur_triangle()
                                'on calcule si le triangle gauche est superpose
                                'le point rouge est pour le reperage des excedents
                                If triangle8_1.Top - ctrl.Top + 53 <= 10 And triangle8_1.Top - ctrl.Top + 53 >= -10 And ((triangle8_1.Left) - ctrl.Left) <= 10 And ((triangle8_1.Left) - ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + Chr(104)
                                        chiffrage()
                                        ' The candidate's h number, paired with chiffre1b in row 1
                                        ' of the mode 3 form.
                                        chiffre2h = chiffreh
                                        triangle8_1.Top = ctrl.Top - 53
                                        triangle8_1.Left = ctrl.Left
                                        triangle8_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        ' A matching spot with the wrong colour returns the piece
                                        ' and ends the handler; the counter is not reached.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'le triangle droit doit se caller a droite du sommet gauche
            If trg3 = 1 Then
                ' Mode 3 left-side check, same rule as mode 2: a placed piece 30 pixels to the
                ' left at the same Top needs colour 2 or 4 on its d edge, and its number goes into
                ' chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + Chr(100)
                                    couleur_triangle()
                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + Chr(100)
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' Mode 3 right-side check: a placed piece 30 pixels to the right at the same Top
                ' needs colour 3 or 4 on its g edge.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + Chr(103)
                                    couleur_triangle()
                                    If triangle8_1.Left + 30 = ctrl3.Left And triangle8_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + Chr(103)
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle est calle en triangle inferieur sans probleme
            'il faut verifier si il y a du vide sur la pyramide
            For h = 1 To 61
                ' Same exact-overlap scan as the other modes, run on the mode 3 position or on the
                ' untouched drop position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' The mode 3 form: row 1 pairs chiffre2h with chiffre1b, and row 2 pairs chiffre3d
                ' with chiffre1g.
                calculstriangle3 = New calculseul
                calculstriangle3.Show()
                '''''''''on doit mettre en place les resultats triangle gauche et droit'''''
                '''''triangle superieur est toujours superieur et triangle inferieur au meme niveau'''
                If operation = 1 Then
                    calculstriangle3.chiffre1.Text = chiffre2h
                    calculstriangle3.chiffre2.Text = chiffre1b
                    calculstriangle3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculstriangle3.chiffre1.Text = chiffre2h
                        calculstriangle3.chiffre2.Text = chiffre1b
                    Else
                        calculstriangle3.chiffre1.Text = chiffre1b
                        calculstriangle3.chiffre2.Text = chiffre2h
                    End If
                    calculstriangle3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculstriangle3.chiffre1.Text = chiffre2h
                        calculstriangle3.chiffre2.Text = chiffre1b
                    Else
                        calculstriangle3.chiffre1.Text = chiffre1b
                        calculstriangle3.chiffre2.Text = chiffre2h
                    End If
                    calculstriangle3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculstriangle3.chiffre1.Text = chiffre2h
                        calculstriangle3.chiffre2.Text = chiffre1b
                    Else
                        calculstriangle3.chiffre1.Text = chiffre1b
                        calculstriangle3.chiffre2.Text = chiffre2h
                    End If
                    calculstriangle3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculstriangle3.chiffre3.Text = chiffre3d
                        calculstriangle3.chiffre4.Text = chiffre1g
                        calculstriangle3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculstriangle3.chiffre3.Text = chiffre3d
                            calculstriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle3.chiffre3.Text = chiffre1g
                            calculstriangle3.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculstriangle3.chiffre3.Text = chiffre3d
                            calculstriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle3.chiffre3.Text = chiffre1g
                            calculstriangle3.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculstriangle3.chiffre3.Text = chiffre3d
                            calculstriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculstriangle3.chiffre3.Text = chiffre1g
                            calculstriangle3.chiffre4.Text = chiffre3d
                        End If
                        calculstriangle3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculstriangle3.chiffre5.Text = chiffre4h
                        calculstriangle3.chiffre6.Text = chiffre1b
                        calculstriangle3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculstriangle3.chiffre5.Text = chiffre4h
                            calculstriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle3.chiffre5.Text = chiffre1b
                            calculstriangle3.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculstriangle3.chiffre5.Text = chiffre4h
                            calculstriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle3.chiffre5.Text = chiffre1b
                            calculstriangle3.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculstriangle3.chiffre5.Text = chiffre4h
                            calculstriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculstriangle3.chiffre5.Text = chiffre1b
                            calculstriangle3.chiffre6.Text = chiffre4h
                        End If
                        calculstriangle3.signe3.Text = ":"
                    End If
                End If
                ' The same "/" placeholders and disabled answer boxes apply to unused rows and,
                ' when both are unused, to the total.
                If trd3 = 0 Then
                    calculstriangle3.chiffre3.Text = "/"
                    calculstriangle3.chiffre4.Text = "/"
                    calculstriangle3.resultat2.Text = "/"
                    calculstriangle3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculstriangle3.chiffre5.Text = "/"
                    calculstriangle3.chiffre6.Text = "/"
                    calculstriangle3.resultat3.Text = "/"
                    calculstriangle3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculstriangle3.total.Text = "/"
                    calculstriangle3.total.Enabled = False
                End If
                ' The optional " x" prefixes follow the same rule as the other modes.
                If chiffremultiple = 1 Then
                    calculstriangle3.m1.Text = nombrechiffre & " x"
                    calculstriangle3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculstriangle3.m3.Text = nombrechiffre & " x"
                        calculstriangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculstriangle3.m5.Text = nombrechiffre & " x"
                        calculstriangle3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter grows only when some mode kept the piece. Every rejection leaves through
        ' Exit Sub earlier and never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is converted to text when assigned to the label.
            compteur.Text = compteurtriangle
        End If
        ' When no mode found a slot, the piece returns to triangle8_2's position. Enabled is left
        ' alone here because only a successful snap disables the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_1.Top = triangle8_2.Top
            triangle8_1.Left = triangle8_2.Left
        End If
    End Sub
End Class
