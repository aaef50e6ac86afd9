' Handles the release of the dragged piece triangle33_4 on Panel1. A right click swaps it for
' triangle33_5; otherwise the piece is tested against already placed odd-numbered triangles to see
' whether it can snap into the grid. Three placement attempts run in order: to the right of a
' placed triangle, to its left, then below it. The first attempt that snaps sets its trg flag,
' which gates the checks of the two remaining neighbours, the check that the cell is not already
' taken, and the calculation form. Edge colours and edge numbers come from couleur_triangle and
' chiffrage through shared fields (couleur1 in, couleur out; chiffre in,
' chiffreg/chiffred/chiffreb out), so each input field must be set before its call. A successful
' drop opens a calculseul form with one row per touching edge and raises the placed-piece counter;
' any colour mismatch or taken cell sends the piece back to triangle33_1's position and leaves
' early.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Bound to the MouseUpEvent of triangle33_4. e.button carries the mouse button, and 2 and 1
    ''' are the only values tested here.
    ''' </summary>
    Private Sub triangle33_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_4.MouseUpEvent
        ' Right button: hide this piece, show triangle33_5 in its place on top of the other
        ' controls, and stop without running any placement test.
        If e.button = 2 Then
            triangle33_4.Visible = False
            triangle33_5.Visible = True
            triangle33_5.BringToFront()
            Exit Sub
        End If
        ' Left button ends the drag by clearing the shared _mouseDown flag. Any other button value
        ' falls through to the placement tests without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        '=================================================================
        '1ere lettre : triangle univers
        '2eme lettre : paire ou impaire 1=impaire 2=paire
        '3eme lettre : a gauche position_1 a droite position_2 some comme 
        '4eme lettre : tb (apres le blanc ) tout en bas, t=tout en haut, m=milieu
        '5eme lettre : 1=impaire 2=paire
        '6eme lettre : 1=impaire 2=paire
        ' triangle 1 2 1t2
        '==> t pour toit (triangle tout en haut), puis  2 : paire ,1  : impaire,
        ' puis t pour toit    (ils sont sur une meme ligne), 2 : paire, 1 : impaire

        '=================================================================
        'initialise les triangles noirs utiliser durant le jeu
        trg1 = 0
        ' The flags are class fields, so they are reset on every release; stale values from an
        ' earlier drop would otherwise reopen calculation rows. In trg/trd/trh 1, 2 and 3, the
        ' digit is the attempt (1 right of a placed triangle, 2 left of it, 3 below it), and the
        ' letters mark whether the first, second and third touching edge matched.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: chiffre1g for its left edge, chiffre1d for its right
        ' edge, and chiffre1h for the edge facing a triangle 53 pixels above. Each is paired in
        ' the form with the neighbour edge it touches.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 9
        ' Attempt 1 scans every name triangleA_B, with A from 1 to 61 and odd B (1, 3, 5), for a
        ' placed triangle whose right side the piece was dropped against. Each candidate name
        ' costs a full pass over Panel1.Controls, because controls are found by comparing names.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count. The piece's Top must also lie above
                        ' socle1's Top by more than one triangle1_1 height; a drop lower than that
                        ' never snaps in this attempt.
                        If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", the key of that
                            ' triangle's right edge. couleur_triangle is called after couleur1 is
                            ' set, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap test with a 10 pixel tolerance around the spot 30 pixels right
                            ' of the placed triangle. For a triangle at Left 100, Top 200 the
                            ' target is (130, 200): a drop at (137, 195) gives differences 7 and
                            ' -5 and passes, while (142, 200) gives 12 and fails.
                            If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left + 30) <= 10 And triangle33_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The right edge accepts colour code 3 or 4; any other code
                                ' rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same edge key through chiffre and returns
                                    ' the edge's number in chiffred. That number is kept in
                                    ' chiffre2d as the neighbour operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap exactly onto the target and disable the piece. The
                                    ' piece then sits on grid coordinates, so the neighbour tests
                                    ' below can use exact equality, and the occupancy scan has to
                                    ' exclude it by name.
                                    triangle33_4.Top = ctrl.Top
                                    triangle33_4.Left = ctrl.Left + 30
                                    triangle33_4.Enabled = False
                                    ' trg1 = 1 marks attempt 1 as snapped. It gates the two
                                    ' neighbour scans, the form and the counter, and it keeps
                                    ' attempts 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: send the piece back to triangle33_1's
                                    ' position and leave. No flag is set and the counter is
                                    ' untouched.
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Second neighbour of attempt 1: a placed odd triangle exactly 30 pixels right of the
        ' snapped piece on the same row. Its left edge (suffix g) must carry colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle33_4.Left + 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Its number becomes the neighbour operand of row 2, and
                                        ' trd1 switches that row on in the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second edge undoes the snap: the piece
                                        ' goes back to triangle33_1's position and is enabled
                                        ' again so it can be dragged anew. trg1 stays 1, but the
                                        ' early exit skips the form and the counter.
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Third neighbour of attempt 1: a placed odd triangle with the same Left and a Top 53
        ' pixels higher. Its bottom edge (suffix b) must carry colour 2 or 4, and its number goes
        ' to chiffre4b for row 3.
        If trg1 = 1 Then 'si elevé a gauche
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                            If ctrl3.Enabled = False Then 'chercher s'il y a un triangle avec le bon nom disponible 
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then 'chercher sa coordonnée par rapport au triangle5_3
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' Occupancy check, run after the neighbour tests. If a disabled even-numbered triangle (B
        ' = 2, 4, 6) already sits at exactly the piece's position, the cell is taken, and the
        ' piece is returned and re-enabled. The scan also runs when trg1 is 0, and then it
        ' compares against the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since after
                            ' snapping it is itself an even-numbered, disabled control at that
                            ' spot.
                            If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                ' si il n'y a pas de soustrahend on remet les valeurs a zero  
                                triangle33_4.Enabled = True
                                triangle33_4.Top = triangle33_1.Top
                                triangle33_4.Left = triangle33_1.Left
                                triangle33_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' The form is built only after every check has passed. Each row pairs a neighbour's edge
        ' number with this piece's facing edge number: row 1 is chiffre2d with chiffre1g, row 2 is
        ' chiffre3g with chiffre1d, and row 3 is chiffre4b with chiffre1h.
        If trg1 = 1 Then 'faire 3 calculs
            ' A new calculseul form is created and shown on each successful drop; calcul is local,
            ' so this handler keeps no reference to it afterwards.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign for every row. 1 adds in the given order, 2 subtracts
            ' with the larger operand first, 3 multiplies in random order, and 4 divides with the
            ' larger operand first. For any other value, row 1's fields are left as the form sets
            ' them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger operand first: with chiffre2d = 4 and chiffre1g = 6, the row shows 6 - 4.
                ' On a tie the Else branch puts this piece's number first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd() is in [0, 1). For example, 0.7
                ' gives Int(2.4) = 2, so this piece's number is written first.
                Randomize() : mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction; with chiffre2d = 3 and chiffre1g
                ' = 6 the row shows 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched, following the same
            ' operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Fresh random order for row 2, independent of the order chosen for row 1.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 depends on trh1, which is set by the neighbour 53 pixels above.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    ' Fresh random order for row 3.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Rows without a touching neighbour show "/" in both operands and in their disabled
            ' result box, so only matched edges ask for an answer.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False

            End If
            ' When only row 1 is active, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's m labels get nombrechiffre followed by
            ' " x". Labels of inactive rows are not written.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x" : calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x" : calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x" : calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        '==========================================================================================================

        If trg1 = 0 Then 'si elevé a gauche
            ' Attempt 2 runs only when attempt 1 did not snap. Here the piece is dropped against
            ' the left side of a placed odd triangle, so the touched edge is that triangle's left
            ' edge (suffix g), accepted with colour 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                'comprend le triangle en cours (couleur)
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same 10 pixel tolerance, mirrored: for a triangle at Left 100,
                                ' Top 200 the target is (70, 200), so a drop at (63, 204) passes.
                                If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left - 30) <= 10 And triangle33_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's left-edge number becomes row 1's
                                        ' operand, paired with this piece's right-edge number
                                        ' chiffre1d. gauche is set to 1 only on this path and is
                                        ' not among the fields reset at the start of the handler.
                                        chiffre2g = chiffreg
                                        triangle33_4.Top = ctrl.Top
                                        triangle33_4.Left = ctrl.Left - 30
                                        triangle33_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Mismatch: return to triangle33_1's position and leave,
                                        ' as in attempt 1.
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Second neighbour of attempt 2: a placed odd triangle exactly 30 pixels left of the
            ' snapped piece. Its right edge (suffix d) needs colour 3 or 4, and its number, kept
            ' in chiffre3d, is paired with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle33_4.Left - 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undo the snap and re-enable the piece so it can be
                                            ' dragged again; the early exit skips the form and the
                                            ' counter.
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Third neighbour, as in attempt 1: the triangle 53 pixels above, whose bottom edge
            ' needs colour 2 or 4. Its number is stored in chiffre4b and flagged in trh2.
            If trg2 = 1 Then 'si elevé a gauche
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                                If ctrl3.Enabled = False Then 'chercher s'il y a un triangle avec le bon nom disponible 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then 'chercher sa coordonnée par rapport au triangle5_3
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same occupancy check as after attempt 1, applied to the position attempt 2 may have
            ' snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    ' si il n'y a pas de soustrahend on remet les valeurs a zero  
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Rows for attempt 2: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4b with chiffre1h. They follow the same operation
            ' rules and "/" placeholders as attempt 1.
            If trg2 = 1 Then 'faire 3 calculs
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first; on a tie the Else branch writes chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for row 1 of attempt 2, decided as in attempt 1.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 here is the neighbour 30 pixels to the left, present only when trd2 was
                ' set.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour are blanked with "/" and their result boxes
                ' disabled, as in attempt 1.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                ' The m labels are written only for rows that are active in this attempt.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x" : calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x" : calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x" : calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

            '==========================================================================================================

        End If
        '==========================================================================================================
        If trg1 = 0 And trg2 = 0 Then 'si elevé a gauche
            ' Attempt 3 runs only when neither sideways attempt snapped. Here the piece is dropped
            ' under a placed odd triangle, at the same Left and 53 pixels lower, and the touched
            ' edge is that triangle's bottom edge (suffix b), accepted with colour 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                'comprend le triangle en cours (couleur)
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Tolerance test on the vertical offset: with the placed triangle
                                ' at Top 200 the target Top is 253. A drop at Top 260 gives 260 -
                                ' 200 - 53 = 7 and passes, while Top 265 gives 12 and fails.
                                If triangle33_4.Top - ctrl.Top - 53 <= 10 And triangle33_4.Top - ctrl.Top - 53 >= -10 And triangle33_4.Left - ctrl.Left <= 10 And triangle33_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" : Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snap to 53 pixels below the placed triangle and disable
                                        ' the piece. The bottom-edge number, kept as chiffre2b, is
                                        ' paired with chiffre1h in row 1.
                                        triangle33_4.Top = ctrl.Top + 53
                                        triangle33_4.Left = ctrl.Left
                                        triangle33_4.Enabled = False
                                        ' trg3 gates the two side-neighbour scans and the form for
                                        ' this attempt.
                                        trg3 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Left neighbour of the snapped piece: a placed odd triangle 30 pixels left on the
            ' same row, right edge colour 3 or 4. Its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle33_4.Left - 30 = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right neighbour: a placed odd triangle 30 pixels right on the same row, left edge
            ' colour 1 or 4. Its number goes to chiffre4g for row 3 and is paired with chiffre1d.
            If trg3 = 1 Then 'si elevé a gauche
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                                If ctrl3.Enabled = False Then 'chercher s'il y a un triangle avec le bon nom disponible 
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle33_4.Left + 30 = ctrl3.Left And triangle33_4.Top = ctrl3.Top Then 'chercher sa coordonnée par rapport au triangle5_3
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Occupancy check once more, for the position chosen by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'chercher s'il y a un triangle avec le bon nom disponible 
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    ' si il n'y a pas de soustrahend on remet les valeurs a zero  
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Rows for attempt 3: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then 'faire 3 calculs
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for row 1; mul is 1 or 2 as traced in attempt 1.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' In this attempt row 3 depends on trh3, the right-hand neighbour, not on a
                ' triangle above as in the first two attempts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Blank out unmatched rows with "/" and disable their result boxes.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                ' The m labels follow the same rule as in the other attempts, limited to active
                ' rows.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x" : calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x" : calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x" : calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        '==========================================================================================================

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped. The piece was never disabled on this path, so only its position
            ' is reset to triangle33_1's.
            triangle33_4.Top = triangle33_1.Top
            triangle33_4.Left = triangle33_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' A snapped attempt that passed every check counts one more placed triangle and shows
            ' the total in compteur; the early exits never reach this line.
            compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        End If
    End Sub
End Class
