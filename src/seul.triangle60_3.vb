' Handles the mouse release on the draggable tile triangle60_3 of the seul form. A right click
' swaps it for triangle60_4; any other release tries to lock the tile against tiles already fixed
' in Panel1. Three placements are tried in turn, each only when the earlier ones found no anchor:
' to the right of a tile (using its right face), to the left of a tile (using its left face), then
' above a tile (using its top face), each with a 10-pixel tolerance before snapping. After a snap,
' the handler checks the neighbouring positions for matching faces and refuses a spot already
' taken by a disabled odd-suffix tile. Matched face values come back from chiffrage through shared
' form fields and fill a new calculseul window, one operation row per matched pair, while every
' rejection sends the tile back to triangle60_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is compared with 2 and 1 only. A value of 2 takes the swap path and 1 clears
    ''' _mouseDown, while any other value skips both and still runs the full placement search.
    ''' </summary>
    Private Sub triangle60_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_3.MouseUpEvent


        ' A right click hides this tile and shows triangle60_4 in front of it. The rest of the
        ' handler does not run.
        If e.button = 2 Then
            triangle60_3.Visible = False
            triangle60_4.Visible = True
            ' BringToFront puts triangle60_4 on top of any overlapping controls in the z-order, so
            ' the swapped tile is the one the user sees and clicks next.
            triangle60_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' The form-level _mouseDown flag is cleared only on a left release; other buttons
            ' leave it as it was before the search runs.
            _mouseDown = False
        End If
        ' All nine match flags are reset on every release. Suffix 1 belongs to the right-side
        ' attempt, 2 to the left-side attempt and 3 to the above attempt, and later blocks test
        ' them to choose which attempt runs and which result rows appear, so values left over from
        ' an earlier drop would change that choice.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed face values of this tile, each paired in the calculation with one
        ' neighbour value: chiffre1g against a neighbour's right face, chiffre1d against a
        ' neighbour's left face, and chiffre1b against a neighbour's top face.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 7

        '****************************** 0 triangle à GAUCHE *************************

        For a = 1 To 61
            ' Only suffixes 2, 4 and 6 are searched for anchors and neighbours, giving names such
            ' as triangle12_4. The odd suffixes 1, 3 and 5 are used only by the occupancy check
            ' further down.
            For b = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                ' Each built name is found by scanning every control in Panel1, so one search
                ' makes 183 full passes over the panel (61 numbers times 3 suffixes).
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as fixed anchors, and only those whose Top is
                        ' smaller than socle1.Top minus triangle1_1's height. For example, with
                        ' socle1.Top 500 and a height of 53, an anchor needs a Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d; a length of 12 only needs to cover the
                            ' rest of the name. couleur_triangle runs with couleur1 set this way,
                            ' and couleur is read right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the drop must lie within 10 pixels, either way, of the
                            ' spot 30 pixels right of the anchor on the anchor's Top. With the
                            ' anchor at Left 100 and Top 200, a drop at Left 136 and Top 195 gives
                            ' differences of 6 and -5, so the tile snaps to Left 130, Top 200.
                            If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left + 30) <= 10 And triangle60_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's right face allows the pairing only for couleur 2 or
                                ' 4. Any other value on an anchor in range rejects the whole drop
                                ' at once, even if a later anchor in the loop would have matched.
                                If (couleur = 2 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre, and the value for
                                    ' a d-suffixed name is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact anchor offset and is disabled so
                                    ' later checks treat it as fixed. trg1 then turns on the
                                    ' neighbour checks and this attempt's calculation.
                                    triangle60_3.Top = ctrl.Top
                                    triangle60_3.Left = ctrl.Left + 30
                                    triangle60_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile is rejected and returns to triangle60_2's position.
                                    ' The handler ends here, so no result form opens and compteur
                                    ' is not incremented.
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    : Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next

        Next

        'contrôle des triangles de droitte

        If trg1 = 1 Then

            ' This runs only after the first snap, so every position below is compared exactly
            ' against the snapped Left and Top, with no tolerance.
            For c = 1 To 61
                For d = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                    triangle2 = "triangle" & c & "_" & d

                    ''''' triangle du centre haxut


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' A neighbour on the right touches this tile with its left face,
                                ' hence the g suffix on the name given to couleur_triangle.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' An exact match is required: with the tile at Left 130 and Top
                                ' 200, only a disabled tile at Left 160 and Top 200 qualifies.
                                If triangle60_3.Left + 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                    ' A left face accepts couleur 1 to 4. Any other value rejects
                                    ' the drop and undoes the snap.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g and trd1 fill and enable the second row of the
                                        ' result form for this attempt.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        ' Enabled is set back to True because the snap had
                                        ' disabled the tile; otherwise it would stay fixed at its
                                        ' home position.
                                        triangle60_3.Enabled = True
                                        : Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'triangle de droite du milieu
        If trg1 = 1 Then
            ' The below-neighbour check looks for a tile 53 pixels lower at the same Left, read
            ' through its top face.
            For f = 1 To 61
                For g = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With the tile at Top 200 and Left 130, the neighbour must sit at
                                ' exactly Top 253 and Left 130.
                                If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                    ' A top face accepts only couleur 3 or 4; anything else
                                    ' rejects the drop as above.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h and trh1 fill and enable the third row of the
                                        ' result form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        : Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        '****************contrôle des triangles du haut si il n'y a pas de retournement gauche (gauche c'est la même chose*****************

        For h = 1 To 61
            ' Occupancy check, run whether or not a snap happened: a disabled tile with an odd
            ' suffix at exactly this tile's position blocks the drop.
            For i = 1 To 5 Step 2 ' choix ligne des triangles de gauche
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle60_3 has an odd suffix itself and is disabled after a snap,
                            ' so its own name must be excluded or every snap would reject itself.
                            ' Positions compared here are the snapped ones if a snap happened,
                            ' otherwise the raw drop position.
                            If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                ' Enabled is set True both before and after the move; either way
                                ' the tile ends enabled at triangle60_2's position and the handler
                                ' stops.
                                triangle60_3.Enabled = True
                                triangle60_3.Top = triangle60_2.Top
                                triangle60_3.Left = triangle60_2.Left
                                triangle60_3.Enabled = True
                                : Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        'SI TOUT LES TRIANGLES GSUCHE OU DROITE ONT ETE EXPLORER ALORS ON PASSE AU CALCUL SINON ON RETOURNE A ZERO triangle1_1

        ' calcul *********************************************************************************************

        If trg1 = 1 Then
            ' Each successful placement opens a new calculseul window. The reference is local, so
            ' this handler keeps no handle to the window once it returns.
            Dim resultat As calculseul
            resultat = New calculseul
            resultat.Show()
            ' Timer2 starts and valide is set to "1" for every opened result form, whatever
            ' operation holds.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the row layout: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives
            ' ":". Any other value leaves the first row's operands and sign as the new form
            ' created them.
            If operation = 1 Then '****************addition
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then '**************sous
                ' For subtraction, the value that compares greater goes first. On a tie, the else
                ' branch puts chiffre1g first, which shows the same numbers. For example,
                ' chiffre2d 3 and chiffre1g 5 give 5 - 3.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"

            ElseIf operation = 3 Then '***************multiplication
                ' Randomize reseeds from the system timer. Because Rnd is at least 0 and below 1,
                ' Int(Rnd() * 2 + 1) is 1 or 2, so the two factors appear in random order with
                ' even odds.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If

                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then '**************division
                ' Division also puts the value that compares greater first; for example, 2 and 7
                ' show as 7 : 2.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"

            End If
            ' The second row gets operands only when the right neighbour matched. When trd1 is 0,
            ' it is overwritten with slashes further down.
            If trd1 = 1 Then
                If operation = 1 Then '****************addition
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then '**************sous
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"

                ElseIf operation = 3 Then '***************multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If

                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then '**************division
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"

                End If
            End If
            ' The third row pairs the lower neighbour's top-face value chiffre4h with this tile's
            ' chiffre1b, using the same ordering rules as the other rows.
            If trh1 = 1 Then
                If operation = 1 Then '****************addition
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then '**************sous
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"

                ElseIf operation = 3 Then '***************multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If

                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then '**************division
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"

                End If
            End If
            ' An unmatched second row shows "/" in both operands and in resultat2, and resultat2
            ' is disabled.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False

            End If
            ' An unmatched third row is handled the same way, through chiffre5, chiffre6 and
            ' resultat3.
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are empty, meaning the anchor pairing is
            ' the only operation shown.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of the first row and of each matched extra
            ' row read nombrechiffre followed by " x"; for example, 3 gives "3 x". Labels of
            ' unmatched rows are not touched.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        '////////////////////////////////////////////////////// zone de recherche de droite//////////////////////////

        If trg1 = 0 Then

            ' Second attempt, run only when the first found no anchor in range: the tile goes 30
            ' pixels left of an anchor and is read against the anchor's left face.
            For a = 1 To 61
                For b = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left face is used here, so the name carries the g
                                ' suffix and the value comes back in chiffreg.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now centred on ctrl.Left - 30. An
                                ' anchor at Left 100 and Top 200 accepts a drop at Left 65 and Top
                                ' 208 and snaps it to Left 70, Top 200.
                                If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left - 30) <= 10 And triangle60_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left face accepts couleur 1 to 4; any other value on an
                                    ' anchor in range rejects the drop.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_3.Top = ctrl.Top
                                        triangle60_3.Left = ctrl.Left - 30
                                        triangle60_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 on this path only and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        ' On rejection the tile returns to triangle60_2's position
                                        ' and nothing further runs.
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' control pour les trianlges de gauche
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left-neighbour check needs a disabled tile at exactly
                                    ' Left - 30 on the same Top, read through its right face.
                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        ' A right face accepts only couleur 2 or 4, the same rule
                                        ' as for the first attempt's anchor.
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d and trd2 fill and enable the second row
                                            ' for this attempt.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            ' The tile is re-enabled because the snap had disabled
                                            ' it.
                                            triangle60_3.Enabled = True
                                            : Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            '        ************** triangle gauche du milieu***

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The below-neighbour rule is the same as in the first
                                    ' attempt: exactly 53 pixels lower at the same Left.
                                    If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            ' chiffre4h is shared with the other attempts; only
                                            ' trh2 marks that this attempt found it.
                                            trh2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            : Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            '****************contrôle des triangles du haut si il n'y a pas de retournement gauche *****************
            For h = 1 To 61
                For i = 1 To 5 Step 2 ' choix ligne des triangles de gauche
                    triangle4 = "triangle" & h & "_" & i



                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The same occupancy rule as before: an exact position match with
                                ' a disabled odd-suffix tile other than triangle60_3 sends the
                                ' tile home.
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    : Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            '' CALCUL

            If trg2 = 1 Then
                ' Result form for the second attempt: the anchor's left-face value chiffre2g pairs
                ' with this tile's chiffre1d.
                Dim resultat As calculseul

                resultat = New calculseul
                resultat.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then '****************addition
                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then '**************sous
                    ' The value that compares greater goes first; on a tie, chiffre1d is shown
                    ' first.
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "-"

                ElseIf operation = 3 Then '***************multiplication
                    Randomize()
                    ' 1 keeps the anchor value first and 2 swaps it, each with even odds.
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If


                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then '**************division
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = ":"

                End If
                ' The second row pairs the left neighbour's right-face value chiffre3d with
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then '****************addition
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then '**************sous
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"

                    ElseIf operation = 3 Then '***************multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If


                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then '**************division
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"

                    End If
                End If
                ' The third row uses the same pairing as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then '****************addition
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then '**************sous
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"

                    ElseIf operation = 3 Then '***************multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If

                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then '**************division
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"

                    End If
                End If
                ' Unmatched rows are slashed and their answer boxes disabled, following the same
                ' rules as in the first attempt.
                If trd2 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                ' total is disabled only when neither neighbour row matched.
                If trd2 = 0 And trh2 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                ' The m labels get the nombrechiffre prefix only for the first row and the matched
                ' rows.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If



        '''''****************************** CONTROLE DES TRIANGLES DU HAUT**************************:
        If trg1 = 0 And trg2 = 0 Then


            ' Third attempt, run only when neither side attempt found an anchor: the tile sits
            ' above an anchor and is read against the anchor's top face.
            For a = 1 To 61
                For b = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is near zero when the drop lies about 53
                                ' pixels above the anchor. An anchor at Top 300 and Left 100 with
                                ' a drop at Top 250 and Left 104 gives 3 and 4, so the tile snaps
                                ' to Top 247, Left 100.
                                If triangle60_3.Top - ctrl.Top + 53 <= 10 And triangle60_3.Top - ctrl.Top + 53 >= -10 And triangle60_3.Left - ctrl.Left <= 10 And triangle60_3.Left - ctrl.Left >= -10 Then
                                    ' A top face accepts only couleur 3 or 4; any other value on
                                    ' an anchor in range rejects the drop.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places the tile exactly 53 pixels above the
                                        ' anchor, the same spacing the below-neighbour checks use.
                                        triangle60_3.Top = ctrl.Top - 53
                                        triangle60_3.Left = ctrl.Left
                                        triangle60_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            If trg3 = 1 Then

                'contrôle des triangles GAUCHE

                For c = 1 To 61
                    For d = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must sit at exactly Left - 30 on the same
                                    ' Top, with its right face at couleur 2 or 4.
                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' Both side checks of this attempt set trd3, so a
                                            ' match on either side enables the second row.
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            : Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            '''************controle triangreles droite du milieiu***

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2 ' choix ligne des triangles de gauche
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must sit at exactly Left + 30 on the
                                    ' same Top and is read through a g-suffixed name.
                                    If triangle60_3.Left + 30 = ctrl3.Left And triangle60_3.Top = ctrl3.Top Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            : Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''On vérifie qu'il n'y a pax un triangle de gauche ou de droite  en degrés 180

            For h = 1 To 61
                For i = 1 To 5 Step 2 ' choix ligne des triangles de gauche
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The occupancy check runs once more after this attempt's snap,
                                ' using the same rule as before.
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    : Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next


            '''********************************calcul************
            If trg3 = 1 Then
                ' Result form for the third attempt: the anchor's top-face value chiffre2h pairs
                ' with this tile's chiffre1b in the first row.
                Dim resultat As calculseul
                resultat = New calculseul
                resultat.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then '****************addition
                    resultat.chiffre1.Text = chiffre2h
                    resultat.chiffre2.Text = chiffre1b
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then '**************sous
                    ' The value that compares greater goes first; on a tie, chiffre1b is shown
                    ' first.
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "-"

                ElseIf operation = 3 Then '***************multiplication
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If


                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then '**************division
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = ":"

                End If
                ' The second row reads chiffre3d against chiffre1g, the left-neighbour pairing.
                If trd3 = 1 Then

                    If operation = 1 Then '****************addition
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then '**************sous
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"

                    ElseIf operation = 3 Then '***************multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If


                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then '**************division
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"

                    End If
                End If
                ' The third row is filled only when trh3 is 1 and uses chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then '****************addition
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then '**************sous
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"

                    ElseIf operation = 3 Then '***************multiplication
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If

                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then '**************division
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"

                    End If
                End If
                ' Rows whose flag is still 0 are slashed and their answer boxes disabled.
                If trd3 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                ' total is disabled only when both trd3 and trh3 are 0.
                If trd3 = 0 And trh3 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Only a drop that snapped reaches this point with a flag set, since every rejection left
        ' the handler earlier. Each such drop adds one to compteurtriangle, which is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor in range, so the tile returns to triangle60_2's position. It
        ' is still enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_3.Top = triangle60_2.Top
            triangle60_3.Left = triangle60_2.Left
        End If


    End Sub

End Class
