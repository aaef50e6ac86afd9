' Handles the mouse release on the tile triangle46_6, which carries the values 2, 3 and 6 in
' chiffre1g, chiffre1d and chiffre1h and is dropped among other numbered pieces in Panel1. A right
' click swaps it for triangle46_1. A left release tries three snaps in turn: just right of a
' placed piece, just left of one, or just below one. After a snap it looks for placed pieces
' touching the tile's other two sides. Each side is read by setting couleur1 and calling
' couleur_triangle, then setting chiffre and calling chiffrage, so the shared fields must be set
' before each call. A wrong colour or an overlap sends the tile back to triangle46_1's position; a
' success opens a calculseul window with one to three arithmetic lines and increments the counter.
Option Explicit On

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each release ends in one of three states: the tile is snapped and disabled, it is moved back
    ''' to triangle46_1's coordinates, or (right button) it is hidden. The nine flags cleared below
    ''' record which snap attempt succeeded and which extra neighbours were found. Only they decide
    ''' which attempts run and which lines of the calculation window are filled.
    ''' </summary>
    Private Sub triangle46_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_6.MouseUpEvent
        '=======================================================================================================================
        If e.button = 2 Then
            ' A right click hides this tile and brings triangle46_1 to the front. The placement
            ' tests below do not run after this.
            triangle46_6.Visible = False
            triangle46_1.Visible = True
            ' BringToFront raises triangle46_1 to the top of the z-order among its siblings, so it
            ' draws above any piece it overlaps now that triangle46_6 is hidden.
            triangle46_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any button other than 1 or 2 also
        ' reaches the placement tests below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        '=======================================================================================================================

        '=====================================dimensionnement des triangles affectés nuls=======================================

        trg1 = 0
        ' These flags are declared outside this method, so they keep their values between releases
        ' and must all be cleared here first. trg1, trg2 and trg3 mark which snap attempt matched,
        ' and the trd and trh flags mark the second and third neighbours of that attempt. A
        ' leftover 1 from an earlier drop would skip attempts 2 and 3, or fill a window line with
        ' old numbers.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        '=======================================================================================================================
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 6
        ' Attempt 1 looks for a placed piece that the tile was dropped just to the right of. Names
        ' are built for numbers 1 to 61 with suffixes 1, 3 and 5, which gives 183 names. All of
        ' Panel1's controls are scanned for each name, so names with no matching control are
        ' skipped without error.
        For a = 1 To 61
            ' Step 2 limits the neighbour scans to odd suffixes. The even-suffixed pieces,
            ' triangle46_6 among them, are only checked for overlap further down.
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) skips the eight characters of "triangle" and keeps the
                ' rest. For triangle12_3 it yields 12_3. The length 12 is only an upper bound, so
                ' shorter remainders are taken whole.
                triangle = "triangle" & a & "_" & b
                ' Only children of Panel1 are examined, so pieces placed in any other container
                ' never count as neighbours.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        '=======================================================================================================================
                        If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then
                            ' on détermine la couleur de la case  
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs only after couleur1 holds the key, for example
                            ' coul12_3d for triangle12_3, and the tests below read the shared
                            ' couleur afterwards. Only disabled controls are tested, the same
                            ' state this handler gives the tile when it snaps. The socle1 test
                            ' means a drop lower than one triangle1_1 height above socle1's top is
                            ' never considered by this attempt.
                            couleur_triangle()
                            '=======================================================================================================================
                            'la case verte est comprise dans les limites données et libre,on vérifie qu'elle est identique à la case rouge
                            If triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And triangle46_6.Left - (ctrl.Left + 30) <= 10 And triangle46_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The snap window above requires the tile to be within 10 pixels,
                                ' in each direction, of the point 30 pixels right of the piece at
                                ' the same Top. With the piece at Left 200 and Top 100, a tile at
                                ' 236 and 95 gives 6 and -5 and passes. A tile at Left 241 gives
                                ' 11 and is ignored. Codes 1 to 4 are all accepted on this d side.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1 because chiffrage
                                    ' works from chiffre. The number it produces is taken from
                                    ' chiffred on the next line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    'on détermine le résultat des 2 cases de l'opération à réaliser.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters. The second- and
                                    ' third-neighbour tests compare coordinates with plain
                                    ' equality, so they only find touching pieces from the snapped
                                    ' position, never from the raw drop point.
                                    triangle46_6.Top = ctrl.Top
                                    triangle46_6.Left = ctrl.Left + 30
                                    ' A disabled tile is in the state every scan in this method
                                    ' treats as placed. The overlap test below excludes the tile
                                    ' by name for this reason.
                                    triangle46_6.Enabled = False
                                    ' Setting trg1 does not end the loop. Later pieces are tested
                                    ' against the new, snapped position, and another match would
                                    ' overwrite chiffre2d and move the tile again.
                                    trg1 = 1
                                Else
                                    ' A piece inside the window with a refused code rejects the
                                    ' whole drop. The tile returns to triangle46_1's coordinates
                                    ' and the method ends, so no window opens and the counter
                                    ' stays the same. Unlike the later rejections, this one does
                                    ' not set Enabled back to True.
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If


                    End If

                Next
            Next
        Next
        '=======================================================================================================================

        If trg1 = 1 Then


            ' The second neighbour for attempt 1 is a placed odd-suffixed piece exactly 30 pixels
            ' to the tile's right at the same Top. There is no tolerance here, so only a piece at
            ' exactly those coordinates is paired.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            '=======================================================================================================================
                            If ctrl2.Enabled = False Then
                                ' The g key is read because this piece sits on the tile's right
                                ' and faces the tile's chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_6.Left + 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                    ' This side accepts only codes 1 and 4, while the first snap
                                    ' accepted 1 to 4. A touching piece with any other code
                                    ' rejects the drop even though the first snap succeeded.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after a snap must undo it. The tile moves
                                        ' back and is re-enabled; otherwise it would stay disabled
                                        ' and count as placed in later scans. trg1 remains 1, but
                                        ' Exit Sub keeps the window from opening, and the reset at
                                        ' the top clears the flag on the next release.
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If
        '=======================================================================================================================
        'test pour dévoiler le triangle hachuré 
        If trg1 = 1 Then

            ' The third neighbour for attempt 1 is a placed piece whose Top is exactly 53 pixels
            ' less than the tile's and whose Left is equal. Its b key is paired with chiffre1h.
            ' The same 53-pixel step is used by attempt 3 when it snaps a tile below a piece.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            '=======================================================================================================================
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                    ' A b key passes only with code 2 or 4. This holds in all
                                    ' three b tests. Code 4 is the one value accepted on every
                                    ' side: d accepts 1 to 4, g accepts 1 or 4, and b accepts 2 or
                                    ' 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same undo as for the second neighbour: move
                                        ' back, re-enable, and stop before the window and counter.
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        '=======================================================================================================================
        For h = 1 To 61
            ' The overlap check runs whether or not attempt 1 snapped. Any disabled piece with
            ' suffix 2, 4 or 6 at exactly the tile's Top and Left means two pieces share one spot.
            ' triangle46_6 is itself in this even set and, once snapped, sits disabled at that
            ' very spot, hence the name exclusion.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        '=======================================================================================================================
                        If ctrl4.Enabled = False Then
                            If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                ' This exit skips the window and the counter even when trg1 is
                                ' already 1. An overlapping drop leaves no effect except the
                                ' returned, re-enabled tile.
                                triangle46_6.Enabled = True
                                triangle46_6.Top = triangle46_1.Top
                                triangle46_6.Left = triangle46_1.Left
                                triangle46_6.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next
        '=======================================================================================================================

        If trg1 = 1 Then

            ' Attempt 1 succeeded, so a new calculseul window is created and shown for this drop.
            ' Timer2 is started and valide set to "1" each time such a window opens.
            Dim calculs As New calculseul()
            calculs.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            If operation = 1 Then
                '=======================================================================================================================
                calculs.chiffre1.Text = chiffre2d
                ' In addition the neighbour's number always comes first. A left piece giving 4
                ' shows 4 + 2.
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"
            ElseIf operation = 2 Then
                '=======================================================================================================================
                If chiffre2d > chiffre1g Then
                    ' For subtraction the greater value by the > comparison goes first, so 5 and 2
                    ' show 5 - 2 rather than 2 - 5. On a tie the Else branch puts chiffre1g first,
                    ' which reads the same.
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "-"
            ElseIf operation = 3 Then
                '=======================================================================================================================
                '-----------------------------------mix des opérations--------------------------------------------------------
                Randomize()
                ' Randomize reseeds Rnd from the system timer. Rnd returns values in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance. This decides
                ' which factor is written first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                '---------------------------------------------------------------------------------------------------------
                calculs.signe1.Text = "x"
            ElseIf operation = 4 Then
                '=======================================================================================================================

                If chiffre2d > chiffre1g Then
                    ' Division follows the same order rule as subtraction. A left piece giving 8
                    ' shows 8 : 2, and one giving 1 shows 2 : 1.
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If
            If trd1 = 1 Then
                If operation = 1 Then
                    '=======================================================================================================================
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    '=======================================================================================================================
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    '=======================================================================================================================
                    '-----------------------------------mix des opérations--------------------------------------------------------
                    Randomize()
                    ' Each line makes its own Randomize and Rnd draw, so under multiplication the
                    ' factor order is chosen separately for every line.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    '---------------------------------------------------------------------------------------------------------
                    calculs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    '=======================================================================================================================

                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"

                End If
            End If
            If trh1 = 1 Then
                If operation = 1 Then
                    '=======================================================================================================================
                    calculs.chiffre5.Text = chiffre4b
                    calculs.chiffre6.Text = chiffre1h
                    calculs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    '=======================================================================================================================
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        ' For example, chiffre4b = 4 makes 4 > 6 false, so this branch puts
                        ' chiffre1h first and the line reads 6 - 4.
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    '=======================================================================================================================
                    '-----------------------------------mix des opérations--------------------------------------------------------
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    '---------------------------------------------------------------------------------------------------------
                    calculs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    '=======================================================================================================================

                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If
            '=======================================================================================================================
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
                calculs.m1.Text = nombrechiffre & " " & "x"
                calculs.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " " & "x"
                    calculs.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " " & "x"
                    calculs.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If


        '=======================================================================================================================
        If trg1 = 0 Then

            ' Attempt 2 runs only if attempt 1 found no piece within its window. It rescans for a
            ' placed piece that the tile was dropped just to the left of, at 30 pixels less than
            ' the piece's Left, and reads the piece's g key.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            '=======================================================================================================================
                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then
                                ' on détermine la couleur de la case  
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                '=======================================================================================================================
                                'la case verte est comprise dans les limites données et libre,on vérifie qu'elle est identique à la case rouge
                                If triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And triangle46_6.Left - (ctrl.Left - 30) <= 10 And triangle46_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the window compares tile.Left with ctrl.Left - 30. With
                                    ' the piece at Left 200, a tile at 165 gives 165 - 170 = -5
                                    ' and passes. This g side accepts only codes 1 and 4, unlike
                                    ' the d side in attempt 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        'on détermine le résultat des 2 cases de l'opération à réaliser.
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_6.Top = ctrl.Top
                                        triangle46_6.Left = ctrl.Left - 30
                                        triangle46_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not among the
                                        ' flags cleared at the top.
                                        gauche = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '=======================================================================================================================

            If trg2 = 1 Then


                ' The second neighbour for attempt 2 is a piece exactly 30 pixels to the tile's
                ' left at the same Top. It is read through its d key, which accepts codes 1 to 4
                ' as in attempt 1.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                '=======================================================================================================================
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '=======================================================================================================================
            'test pour dévoiler le triangle hachuré 
            If trg2 = 1 Then

                ' The piece-above test is the same as in attempt 1: Top exactly 53 pixels less,
                ' the b key with code 2 or 4, and the value stored in the same chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                '=======================================================================================================================
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '=======================================================================================================================
            For h = 1 To 61
                ' This overlap rejection applies to attempt 2's position. If attempt 2 did not
                ' snap, the tile has not moved since the first overlap check, so this one finds
                ' the same result.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            '=======================================================================================================================
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            '=======================================================================================================================

            If trg2 = 1 Then


                Dim calculs As New calculseul()
                calculs.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    '=======================================================================================================================
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    '=======================================================================================================================
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        ' For example, chiffre2g = 1 makes 1 > 3 false, so this branch writes 3
                        ' first and subtraction reads 3 - 1.
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    '=======================================================================================================================
                    '-----------------------------------mix des opérations--------------------------------------------------------
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    '---------------------------------------------------------------------------------------------------------
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    '=======================================================================================================================

                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        '=======================================================================================================================
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        '=======================================================================================================================
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        '=======================================================================================================================
                        '-----------------------------------mix des opérations--------------------------------------------------------
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        '---------------------------------------------------------------------------------------------------------
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        '=======================================================================================================================

                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        '=======================================================================================================================
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        '=======================================================================================================================
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        '=======================================================================================================================
                        '-----------------------------------mix des opérations--------------------------------------------------------
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        '---------------------------------------------------------------------------------------------------------
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        '=======================================================================================================================

                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If

                '=======================================================================================================================
                If trd2 = 0 Then
                    ' Missing lines are marked as after attempt 1, this time keyed on trd2 and
                    ' trh2.
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' The m labels follow the same rule as after attempt 1, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " " & "x"
                    calculs.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculs.m3.Text = nombrechiffre & " " & "x"
                        calculs.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = nombrechiffre & " " & "x"
                        calculs.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If
        '=======================================================================================================================
        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither side snap matched. It looks for a placed piece that
            ' the tile was dropped just below, with the tile's Top about 53 pixels greater than
            ' the piece's and the two Lefts within 10 pixels.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            '=======================================================================================================================
                            If ctrl.Enabled = False And triangle46_6.Top < socle1.Top - triangle1_1.Height Then
                                ' on détermine la couleur de la case  
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                '=======================================================================================================================
                                'la case verte est comprise dans les limites données et libre,on vérifie qu'elle est identique à la case rouge
                                If triangle46_6.Top - ctrl.Top - 53 <= 10 And triangle46_6.Top - ctrl.Top - 53 >= -10 And triangle46_6.Left - ctrl.Left <= 10 And triangle46_6.Left - ctrl.Left >= -10 Then
                                    ' With the piece at Top 100 and Left 200, a tile at Top 150
                                    ' and Left 204 gives 150 - 100 - 53 = -3 and 4, which passes.
                                    ' The tile is then snapped to Top 153, Left 200. Only code 2
                                    ' or 4 is accepted on the b key.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        'on détermine le résultat des 2 cases de l'opération à réaliser.
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle46_6.Top = ctrl.Top + 53
                                        triangle46_6.Left = ctrl.Left
                                        triangle46_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '=======================================================================================================================

            If trg3 = 1 Then


                ' The second neighbour for attempt 3 is a piece exactly 30 pixels to the left at
                ' the same Top. Its d key accepts codes 1 to 4, and the value goes to chiffre3d as
                ' in attempt 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                '=======================================================================================================================
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '=======================================================================================================================
            'test pour dévoiler le triangle hachuré 
            If trg3 = 1 Then


                ' The third test here differs from the other two attempts. Instead of a piece
                ' above, it looks for a piece exactly 30 pixels to the right, reads its g key with
                ' code 1 or 4, and stores the value in chiffre4g.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                '=======================================================================================================================
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle46_6.Left + 30 = ctrl3.Left And triangle46_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            '=======================================================================================================================
            For h = 1 To 61
                ' This overlap rejection applies to attempt 3's snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            '=======================================================================================================================
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            '=======================================================================================================================

            If trg3 = 1 Then


                Dim calculs As New calculseul()
                calculs.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    '=======================================================================================================================
                    calculs.chiffre1.Text = chiffre2b
                    calculs.chiffre2.Text = chiffre1h
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    '=======================================================================================================================
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        ' For example, chiffre2b = 9 takes the If branch and writes 9 - 6, while
                        ' chiffre2b = 4 takes this Else and writes 6 - 4.
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    '=======================================================================================================================
                    '-----------------------------------mix des opérations--------------------------------------------------------
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    '---------------------------------------------------------------------------------------------------------
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    '=======================================================================================================================

                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        '=======================================================================================================================
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        '=======================================================================================================================
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        '=======================================================================================================================
                        '-----------------------------------mix des opérations--------------------------------------------------------
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        '---------------------------------------------------------------------------------------------------------
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        '=======================================================================================================================

                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        '=======================================================================================================================
                        calculs.chiffre5.Text = chiffre4g
                        calculs.chiffre6.Text = chiffre1d
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        '=======================================================================================================================
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        '=======================================================================================================================
                        '-----------------------------------mix des opérations--------------------------------------------------------
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        '---------------------------------------------------------------------------------------------------------
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        '=======================================================================================================================

                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                '=======================================================================================================================
                If trd3 = 0 Then
                    ' Missing lines are marked as in the other attempts, keyed on trd3 and trh3.
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' The m labels follow the same rule again, gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " " & "x"
                    calculs.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculs.m3.Text = nombrechiffre & " " & "x"
                        calculs.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculs.m5.Text = nombrechiffre & " " & "x"
                        calculs.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        '=======================================================================================================================
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped, so the tile returns to triangle46_1's coordinates. This covers
            ' drops far from any piece and drops in the zone near socle1 that the first-stage
            ' scans exclude.
            triangle46_6.Top = triangle46_1.Top
            triangle46_6.Left = triangle46_1.Left

        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one of trg1, trg2 and trg3 can be 1, because attempts 2 and 3 run only after
            ' the earlier ones failed. Each successful drop therefore adds exactly 1. Rejections
            ' by colour or overlap exit earlier and never reach this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
