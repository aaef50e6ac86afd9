' Places the triangle2_2 piece on a board in Panel1, where the scans treat a disabled control as a
' placed piece. Candidates are found by building names of the form "triangleN_M" and matching each
' control's Name, then testing fixed offsets: 30 pixels between side neighbours and 53 between a
' piece and the one above it. Colours and edge numbers pass through form fields, so couleur1 is
' set before couleur_triangle and chiffre before chiffrage, and couleur, chiffred, chiffreg or
' chiffreb are read just after. Each neighbour's number is paired with this piece's own edge
' number in up to three rows of a calculseul window, with the sign chosen by operation.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releasing the mouse over this piece tries three attachments in this order: to the right of a
    ''' placed triangle, to its left, then below it. Each later attempt runs only if the earlier
    ''' ones attached nothing. An accepted drop snaps and disables the piece, opens one calculseul
    ''' window and adds one to the counter. A colour mismatch or an occupied square sends the piece
    ''' back to the position of triangle2_1. The scan does not run for the right mouse button, which
    ''' only hides this piece.
    ''' </summary>
    Private Sub triangle2_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_2.MouseUpEvent
        'on rend invisible le triangle2_2
        If e.button = 2 Then : triangle2_2.Visible = False
            'l'état du triangle2_3 change (visible)
            triangle2_3.Visible = True : triangle2_3.BringToFront()
            ' Leaving here, before the flags are reset, means a right click changes no scan state,
            ' opens no window and leaves the counter alone.
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown; any value other than 1 or 2 still runs the whole
        ' scan but leaves _mouseDown as it was.
        If e.button = 1 Then : _mouseDown = False : End If
        ' These flags are form fields shared by every branch below and gate all later steps, so
        ' they are zeroed on each drop; otherwise a flag from an earlier drop could open a window
        ' or add to the counter for this one.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' This piece's own edge numbers (left 5, right 2, top 8) are the second operand in every
        ' row the window shows, whichever attempt succeeds.
        chiffre1g = 5 : chiffre1d = 2 : chiffre1h = 8
        'on scanne toutes les lignes colonnes à la recherche d'un triangle 1 noir
        'ou vert
        'ligne 1
        For a = 1 To 61
            ' Only odd indices 1, 3 and 5 are candidates here, so triangle2_2 (index 2) can never
            ' be matched against itself; 61 by 3 gives 183 names, each compared with every control
            ' in Panel1.
            For b = 1 To 5 Step 2 'on ne regarde les triangles noirs car en 1er + 6
                ' For example a = 3 and b = 5 build "triangle3_5", which must equal a control's
                ' Name exactly.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test accepts a drop only when the piece sits at least one
                        ' triangle1_1 height above socle1's top; with socle1.Top 400 and a height
                        ' of 50, Top must be below 350.
                        If ctrl.Enabled = False And triangle2_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle3_5" gives "3_5" and couleur1 becomes "coul3_5d"; a length
                            ' of 12 just takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs with the couleur1 just built and couleur is
                            ' tested on the next lines, so the assignment has to stay above this
                            ' call.
                            couleur_triangle()
                            ' A 10 pixel tolerance on both axes around the spot 30 pixels right of
                            ' the neighbour: with the neighbour at Left 100, Top 200, a drop at
                            ' Left 135, Top 195 gives 5 and -5 and is accepted.
                            If (triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left + 30) <= 10 And triangle2_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 1 and 4 accept the join; any other code inside the
                                ' tolerance rejects the drop and ends the handler, so no window
                                ' opens and the counter is not increased.
                                If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set before chiffrage so that chiffred holds the
                                    ' neighbour's number; the piece then snaps to the exact spot,
                                    ' Left 130, Top 200 in the example above.
                                    chiffrage() : chiffre2d = chiffred : triangle2_2.Top = ctrl.Top : triangle2_2.Left = (ctrl.Left + 30)
                                    ' Disabling marks the piece as placed for later scans,
                                    ' including other pieces' scans, and trg1 opens the neighbour
                                    ' checks and the window below.
                                    triangle2_2.Enabled = False : trg1 = 1
                                Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'on va donc regarder si triangle1_3 est présent (vert)
        If trg1 = 1 Then
            ' This scan runs after the snap, so exact equality can be used instead of a tolerance.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix asks for the side of the neighbour on the right
                                ' that faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels to the right on the
                                ' same row: with this piece at Left 130, Top 200, the neighbour
                                ' must be at Left 160, Top 200.
                                If (triangle2_2.Left + 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' chiffre3g keeps the right neighbour's number for row two
                                        ' of the window.
                                        chiffrage() : chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'ligne 3
        If trg1 = 1 Then
            'on va donc regarder si triangle1_7 est présent (bleu)
            For f = 1 To 61
                ' Same 183-name scan again, this time for a placed piece directly above.
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "b" suffix asks for the bottom side of the piece above,
                                ' which touches this piece's top.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece above must have the same Left and a Top 53 pixels
                                ' smaller: with this piece at Top 200, it must be at Top 147.
                                If (triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left) Then
                                    ' Codes 3 and 4 accept; a mismatch undoes the placement as in
                                    ' the right-neighbour check.
                                    If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        ' chiffre4b is the number shown in row three, beside this
                                        ' piece's top number.
                                        chiffrage() : chiffre4b = chiffreb : trh1 = 1
                                    Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'Maintenant, on traite les situations où il y a un 1 blanc
        'ligne 1
        For h = 1 To 61
            ' Even indices 2, 4 and 6 are checked for a placed piece already on the exact same
            ' spot; this check runs even when nothing was attached above.
            For i = 2 To 6 Step 2
                ' Here h = 2 and i = 2 build "triangle2_2", which the name test on the next lines
                ' excludes so the piece does not collide with itself.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact match of Top and Left counts as occupied; a piece a
                            ' single pixel away passes.
                            If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then : triangle2_2.Enabled = True
                                triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'on fait apparaitre les additions et multiplications
        If trg1 = 1 Then
            ' A new window is opened on each accepted drop; earlier windows are left open.
            Dim premi As New calculseul()
            premi.Show()
            ' Codes 1 to 4 give +, -, x and :; any other value leaves row one without numbers or
            ' sign.
            If operation = 1 Then
                premi.chiffre1.Text = chiffre2d
                premi.chiffre2.Text = chiffre1g
                premi.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative: if
                ' chiffre2d is 3, the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    premi.chiffre1.Text = chiffre2d
                    premi.chiffre2.Text = chiffre1g
                Else
                    premi.chiffre1.Text = chiffre1g
                    premi.chiffre2.Text = chiffre2d
                End If
                premi.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2: 0.3 gives Int(1.6)
                ' = 1 and 0.8 gives Int(2.6) = 2, choosing the operand order at random.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    premi.chiffre1.Text = chiffre2d
                    premi.chiffre2.Text = chiffre1g
                Else
                    premi.chiffre1.Text = chiffre1g
                    premi.chiffre2.Text = chiffre2d
                End If

                premi.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, with the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    premi.chiffre1.Text = chiffre2d
                    premi.chiffre2.Text = chiffre1g
                Else
                    premi.chiffre1.Text = chiffre1g
                    premi.chiffre2.Text = chiffre2d
                End If
                premi.signe1.Text = ":"
            End If
            ' Row two exists only when a right neighbour matched; it pairs that neighbour's left
            ' number with this piece's right number, 2.
            If trd1 = 1 Then
                If operation = 1 Then
                    premi.chiffre3.Text = chiffre3g
                    premi.chiffre4.Text = chiffre1d
                    premi.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g at 7 the row reads 7 - 2; with 1 it reads 2 - 1.
                    If chiffre3g > chiffre1d Then
                        premi.chiffre3.Text = chiffre3g
                        premi.chiffre4.Text = chiffre1d
                    Else
                        premi.chiffre3.Text = chiffre1d
                        premi.chiffre4.Text = chiffre3g
                    End If
                    premi.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        premi.chiffre3.Text = chiffre3g
                        premi.chiffre4.Text = chiffre1d
                    Else
                        premi.chiffre3.Text = chiffre1d
                        premi.chiffre4.Text = chiffre3g
                    End If

                    premi.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        premi.chiffre3.Text = chiffre3g
                        premi.chiffre4.Text = chiffre1d
                    Else
                        premi.chiffre3.Text = chiffre1d
                        premi.chiffre4.Text = chiffre3g
                    End If
                    premi.signe2.Text = ":"

                End If

            End If
            ' Row three pairs the number of the piece above with this piece's top number, 8.
            If trh1 = 1 Then
                If operation = 1 Then
                    premi.chiffre5.Text = chiffre4b
                    premi.chiffre6.Text = chiffre1h
                    premi.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        premi.chiffre5.Text = chiffre4b
                        premi.chiffre6.Text = chiffre1h
                    Else
                        premi.chiffre5.Text = chiffre1h
                        premi.chiffre6.Text = chiffre4b
                    End If
                    premi.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        premi.chiffre5.Text = chiffre4b
                        premi.chiffre6.Text = chiffre1h
                    Else
                        premi.chiffre5.Text = chiffre1h
                        premi.chiffre6.Text = chiffre4b
                    End If

                    premi.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        premi.chiffre5.Text = chiffre4b
                        premi.chiffre6.Text = chiffre1h
                    Else
                        premi.chiffre5.Text = chiffre1h
                        premi.chiffre6.Text = chiffre4b
                    End If
                    premi.signe3.Text = ":"

                End If

            End If
            ' A missing row is shown as "/" and its answer box disabled so it cannot be filled in.
            If trd1 = 0 Then
                premi.chiffre3.Text = "/"
                premi.chiffre4.Text = "/"
                premi.resultat2.Text = "/"
                premi.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                premi.chiffre5.Text = "/"
                premi.chiffre6.Text = "/"
                premi.resultat3.Text = "/"
                premi.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists; if one of them exists
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                premi.total.Text = "/"
                premi.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a nombrechiffre prefix; the
            ' labels for rows two and three are set only when those rows exist.
            If chiffremultiple = 1 Then
                premi.m1.Text = nombrechiffre & " x"
                premi.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    premi.m3.Text = nombrechiffre & " x"
                    premi.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    premi.m5.Text = nombrechiffre & " x"
                    premi.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        'Maintenant, on traite les situations où il y a un 1 jaune
        'ligne 1
        If trg1 = 0 Then
            ' The second attempt scans only when the first attached nothing, so a piece snaps in
            ' one direction at most.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit above socle1 applies as in the first attempt.
                            If ctrl.Enabled = False And triangle2_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Attaching on the left of a placed piece means this piece's right
                                ' side touches that piece's left side, hence "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the neighbour: with the
                                ' neighbour at Left 160, Top 200, a drop at Left 125, Top 206
                                ' gives -5 and 6 and snaps to Left 130.
                                If (triangle2_2.Top - ctrl.Top <= 10 And triangle2_2.Top - ctrl.Top >= -10 And triangle2_2.Left - (ctrl.Left - 30) <= 10 And triangle2_2.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Codes 2 and 4 accept; any other code inside the tolerance
                                    ' rejects the drop and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() : chiffre2g = chiffreg : triangle2_2.Top = ctrl.Top : triangle2_2.Left = (ctrl.Left - 30)
                                        ' gauche is set here but not among the fields reset at the
                                        ' start of this handler, so it keeps its value across
                                        ' later drops.
                                        triangle2_2.Enabled = False : trg2 = 1 : gauche = 1
                                    Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on va donc regarder si triangle1_4 ou triangle1_3 est présent (vert)
            If trg2 = 1 Then
                ' After snapping, a placed piece exactly 30 pixels to the left is looked for, with
                ' exact equality.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Its "d" side faces this piece's left side, so codes 1 and 4
                                    ' accept it.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            ' chiffre3d is paired in row two with this piece's
                                            ' left number, 5.
                                            chiffrage() : chiffre3d = chiffred : trd2 = 1
                                        Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ligne 3
            If trg2 = 1 Then
                'on va donc regarder si triangle1_7 est présent (bleu)
                For f = 1 To 61
                    ' The check above this piece repeats the first attempt's rule: same Left, Top
                    ' 53 pixels smaller, code 3 or 4.
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle2_2.Top - 53 = ctrl3.Top And triangle2_2.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            ' chiffre4b feeds row three of this attempt's window.
                                            chiffrage() : chiffre4b = chiffreb : trh2 = 1
                                        Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'Maintenant, on traite les situations où il y a un 1 blanc
            'ligne 1
            For h = 1 To 61
                ' The occupied-spot check is repeated for the new snapped position; an exact hit
                ' sends the piece back and ends the handler.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then : triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on fait apparaitre les additions et multiplications
            If trg2 = 1 Then
                ' This window's row one pairs the number on the placed piece's left side with this
                ' piece's right number, 2.
                Dim deuxi As New calculseul()
                deuxi.Show()
                If operation = 1 Then
                    deuxi.chiffre1.Text = chiffre2g
                    deuxi.chiffre2.Text = chiffre1d
                    deuxi.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the larger number first, so with
                    ' chiffre2g at 9 the row reads 9 - 2.
                    If chiffre2g > chiffre1d Then
                        deuxi.chiffre1.Text = chiffre2g
                        deuxi.chiffre2.Text = chiffre1d
                    Else
                        deuxi.chiffre1.Text = chiffre1d
                        deuxi.chiffre2.Text = chiffre2g
                    End If
                    deuxi.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Same coin toss as before: 1 keeps the neighbour's number first, 2 swaps the
                    ' order.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        deuxi.chiffre1.Text = chiffre2g
                        deuxi.chiffre2.Text = chiffre1d
                    Else
                        deuxi.chiffre1.Text = chiffre1d
                        deuxi.chiffre2.Text = chiffre2g
                    End If

                    deuxi.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        deuxi.chiffre1.Text = chiffre2g
                        deuxi.chiffre2.Text = chiffre1d
                    Else
                        deuxi.chiffre1.Text = chiffre1d
                        deuxi.chiffre2.Text = chiffre2g
                    End If
                    deuxi.signe1.Text = ":"

                End If
                ' Row two here uses the left neighbour's number and this piece's left number, 5.
                If trd2 = 1 Then
                    If operation = 1 Then
                        deuxi.chiffre3.Text = chiffre3d
                        deuxi.chiffre4.Text = chiffre1g
                        deuxi.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            deuxi.chiffre3.Text = chiffre3d
                            deuxi.chiffre4.Text = chiffre1g
                        Else
                            deuxi.chiffre3.Text = chiffre1g
                            deuxi.chiffre4.Text = chiffre3d
                        End If
                        deuxi.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            deuxi.chiffre3.Text = chiffre3d
                            deuxi.chiffre4.Text = chiffre1g
                        Else
                            deuxi.chiffre3.Text = chiffre1g
                            deuxi.chiffre4.Text = chiffre3d
                        End If
                        deuxi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            deuxi.chiffre3.Text = chiffre3d
                            deuxi.chiffre4.Text = chiffre1g
                        Else
                            deuxi.chiffre3.Text = chiffre1g
                            deuxi.chiffre4.Text = chiffre3d
                        End If
                        deuxi.signe2.Text = ":"
                    End If

                End If
                ' Row three uses the piece above and this piece's top number, 8, as in the first
                ' attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        deuxi.chiffre5.Text = chiffre4b
                        deuxi.chiffre6.Text = chiffre1h
                        deuxi.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            deuxi.chiffre5.Text = chiffre4b
                            deuxi.chiffre6.Text = chiffre1h
                        Else
                            deuxi.chiffre5.Text = chiffre1h
                            deuxi.chiffre6.Text = chiffre4b
                        End If

                        deuxi.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            deuxi.chiffre5.Text = chiffre4b
                            deuxi.chiffre6.Text = chiffre1h
                        Else
                            deuxi.chiffre5.Text = chiffre1h
                            deuxi.chiffre6.Text = chiffre4b
                        End If

                        deuxi.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            deuxi.chiffre5.Text = chiffre4b
                            deuxi.chiffre6.Text = chiffre1h
                        Else
                            deuxi.chiffre5.Text = chiffre1h
                            deuxi.chiffre6.Text = chiffre4b
                        End If
                        deuxi.signe3.Text = ":"

                    End If

                End If
                ' Missing rows and, when both are missing, the total are blanked and disabled by
                ' the same rules as the first window.
                If trd2 = 0 Then
                    deuxi.chiffre3.Text = "/"
                    deuxi.chiffre4.Text = "/"
                    deuxi.resultat2.Text = "/"
                    deuxi.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    deuxi.chiffre5.Text = "/"
                    deuxi.chiffre6.Text = "/"
                    deuxi.resultat3.Text = "/"
                    deuxi.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    deuxi.total.Text = "/"
                    deuxi.total.Enabled = False
                End If
                ' The nombrechiffre prefix follows the rows that actually exist.
                If chiffremultiple = 1 Then
                    deuxi.m1.Text = nombrechiffre & " x"
                    deuxi.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        deuxi.m3.Text = nombrechiffre & " x"
                        deuxi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        deuxi.m5.Text = nombrechiffre & " x"
                        deuxi.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        'Maintenant, on traite les situations où il y a un 2 vert
        'ligne 1
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when the piece attached to neither side, and looks for a
            ' placed piece directly above the drop.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The "b" suffix asks for the bottom side of the piece above.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance of 10 around the spot 53 pixels below: with the
                                ' neighbour at Left 160, Top 100, a drop at Left 155, Top 158
                                ' gives 5 and -5 and snaps to Left 160, Top 153.
                                If (triangle2_2.Top - ctrl.Top - 53 <= 10 And triangle2_2.Top - ctrl.Top - 53 >= -10 And triangle2_2.Left - ctrl.Left <= 10 And triangle2_2.Left - ctrl.Left >= -10) Then
                                    ' Codes 3 and 4 accept; any other code inside the tolerance
                                    ' sends the piece back and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage() : chiffre2b = chiffreb : triangle2_2.Top = (ctrl.Top + 53) : triangle2_2.Left = ctrl.Left
                                        ' Disabling marks the piece as placed; trg3 opens the side
                                        ' checks and the third window.
                                        triangle2_2.Enabled = False : trg3 = 1
                                    Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on va donc regarder si triangle1_4 ou triangle1_3 est présent (vert)
            If trg3 = 1 Then
                ' Once snapped below, a placed piece exactly 30 pixels to the left gives row two
                ' through its "d" side.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_2.Left - 30 = ctrl2.Left And triangle2_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() : chiffre3d = chiffred : trd3 = 1
                                        Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on va donc regarder si triangle1_4 ou triangle1_3 est présent (vert)
            If trg3 = 1 Then
                ' The third scan here looks for a right neighbour, not a piece above, because the
                ' piece above is already the main join of this attempt.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A match needs Left 30 pixels larger and the same Top, with
                                    ' code 2 or 4 on the neighbour's "g" side.
                                    If (triangle2_2.Left + 30 = ctrl3.Left And triangle2_2.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then : chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            ' In this attempt trh3 and chiffre4g stand for the
                                            ' right neighbour, so row three carries a side join.
                                            chiffrage() : chiffre4g = chiffreg : trh3 = 1
                                        Else : triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'Maintenant, on traite les situations où il y a un 1 blanc
            'ligne 1
            For h = 1 To 61
                ' The occupied-spot check runs again for the position below the neighbour.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_2.Top = ctrl4.Top And triangle2_2.Left = ctrl4.Left And ctrl4.Name <> "triangle2_2" Then : triangle2_2.Enabled = True
                                    triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left : triangle2_2.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on fait apparaitre les additions et multiplications
            If trg3 = 1 Then
                ' Row one pairs the number of the piece above with this piece's top number, 8.
                Dim troisi As New calculseul()
                troisi.Show()
                If operation = 1 Then
                    troisi.chiffre1.Text = chiffre2b
                    troisi.chiffre2.Text = chiffre1h
                    troisi.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        troisi.chiffre1.Text = chiffre2b
                        troisi.chiffre2.Text = chiffre1h
                    Else
                        troisi.chiffre1.Text = chiffre1h
                        troisi.chiffre2.Text = chiffre2b
                    End If
                    troisi.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        troisi.chiffre1.Text = chiffre2b
                        troisi.chiffre2.Text = chiffre1h
                    Else
                        troisi.chiffre1.Text = chiffre1h
                        troisi.chiffre2.Text = chiffre2b
                    End If
                    troisi.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        troisi.chiffre1.Text = chiffre2b
                        troisi.chiffre2.Text = chiffre1h
                    Else
                        troisi.chiffre1.Text = chiffre1h
                        troisi.chiffre2.Text = chiffre2b
                    End If
                    troisi.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's number with this piece's left number, 5.
                If trd3 = 1 Then
                    If operation = 1 Then
                        troisi.chiffre3.Text = chiffre3d
                        troisi.chiffre4.Text = chiffre1g
                        troisi.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            troisi.chiffre3.Text = chiffre3d
                            troisi.chiffre4.Text = chiffre1g
                        Else
                            troisi.chiffre3.Text = chiffre1g
                            troisi.chiffre4.Text = chiffre3d
                        End If
                        troisi.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            troisi.chiffre3.Text = chiffre3d
                            troisi.chiffre4.Text = chiffre1g
                        Else
                            troisi.chiffre3.Text = chiffre1g
                            troisi.chiffre4.Text = chiffre3d
                        End If
                        troisi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            troisi.chiffre3.Text = chiffre3d
                            troisi.chiffre4.Text = chiffre1g
                        Else
                            troisi.chiffre3.Text = chiffre1g
                            troisi.chiffre4.Text = chiffre3d
                        End If
                        troisi.signe2.Text = ":"
                    End If
                End If
                ' Row three pairs the right neighbour's number with this piece's right number, 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        troisi.chiffre5.Text = chiffre4g
                        troisi.chiffre6.Text = chiffre1d
                        troisi.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            troisi.chiffre5.Text = chiffre4g
                            troisi.chiffre6.Text = chiffre1d
                        Else
                            troisi.chiffre5.Text = chiffre1d
                            troisi.chiffre6.Text = chiffre4g
                        End If
                        troisi.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            troisi.chiffre5.Text = chiffre4g
                            troisi.chiffre6.Text = chiffre1d
                        Else
                            troisi.chiffre5.Text = chiffre1d
                            troisi.chiffre6.Text = chiffre4g
                        End If
                        troisi.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            troisi.chiffre5.Text = chiffre4g
                            troisi.chiffre6.Text = chiffre1d
                        Else
                            troisi.chiffre5.Text = chiffre1d
                            troisi.chiffre6.Text = chiffre4g
                        End If
                        troisi.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked and disabled with the same rules as the
                ' other two windows.
                If trd3 = 0 Then
                    troisi.chiffre3.Text = "/"
                    troisi.chiffre4.Text = "/"
                    troisi.resultat2.Text = "/"
                    troisi.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    troisi.chiffre5.Text = "/"
                    troisi.chiffre6.Text = "/"
                    troisi.resultat3.Text = "/"
                    troisi.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    troisi.total.Text = "/"
                    troisi.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the rows present, as in the other windows.
                If chiffremultiple = 1 Then
                    troisi.m1.Text = nombrechiffre & " x"
                    troisi.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        troisi.m3.Text = nombrechiffre & " x"
                        troisi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        troisi.m5.Text = nombrechiffre & " x"
                        troisi.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt attached the piece, so it returns to triangle2_1's position and stays enabled
        ' for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_2.Top = triangle2_1.Top : triangle2_2.Left = triangle2_1.Left
        End If
        ' The counter goes up once per accepted drop, since at most one attempt can succeed; the
        ' display is refreshed from compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1 : compteur.Text = compteurtriangle
        End If
    End Sub
End Class
