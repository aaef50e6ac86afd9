' Handles the release of the draggable piece triangle42_5 on Panel1. A right click swaps it for
' triangle42_6; other clicks try to snap it to the right of, to the left of, or above a triangle
' already fixed on the board. A drop is matched within 10 pixels and accepted when
' couleur_triangle leaves an allowed value in couleur for the touching side. After a snap, the
' handler looks for more fixed neighbours at exact offsets of 30 pixels sideways or 53 pixels
' down, reads their digits through chiffrage, and undoes the drop if another piece with suffix 1,
' 3 or 5 already sits on the same spot. Touching edges become rows of a new calculseul window that
' pair a board digit with this piece's own 7, 7 or 3, and any rejected drop sends the piece back
' to triangle42_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The checks run in a fixed order: first the right-of placement, then the left-of placement
    ''' only when trg1 stayed 0, then the above placement only when trg1 and trg2 both stayed 0. An
    ''' Exit Sub in the middle skips the counter and the final return home, so each rejection path
    ''' moves the piece home itself before leaving.
    ''' </summary>
    Private Sub triangle42_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_5.MouseUpEvent
        ' Button 2 swaps visibility to triangle42_6, and the placement checks below do not run for
        ' triangle42_5 afterwards.
        If e.button = 2 Then
            triangle42_5.Visible = False
            triangle42_6.Visible = True
            ' BringToFront draws triangle42_6 above any sibling controls it overlaps, so the
            ' swapped-in piece is not hidden behind board triangles.
            triangle42_6.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown; a button value other than 1 or 2 still goes on to the
        ' placement checks below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags carry the outcome between the blocks below. trg1, trg2 and trg3 mark
        ' which placement snapped the piece, and the trd and trh flags mark a side or lower
        ' neighbour found for it. They are zeroed before the first scan because later blocks test
        ' them for 0 or 1 and would otherwise see values left over from the previous drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the digits this piece carries on its left, right and bottom edges. An accepted
        ' contact pairs one of them with the board digit it touches; for example, a board triangle
        ' on the piece's left meets chiffre1g, 7.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 3


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''triangle1_1 c'est les trangles gauche qui doivent aller à gauche'''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


        For a = 1 To 61       '^pour les 61 triangle.
            ' This loop builds the names triangle1_2 to triangle61_6 with suffixes 2, 4 and 6, 183
            ' names in all, and the board triangles are looked up among them.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a.ToString & "_" & b.ToString
                ' Each generated name costs a full pass over Panel1.Controls, so one scan makes
                ' 183 passes. A name with no matching control on the panel never matches and is
                ' skipped without error.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then     'POUR LES TRIANGLE 
                        ' A control counts only when it is disabled and its Top is above
                        ' socle1.Top minus triangle1_1.Height. With socle1.Top at 600 and a height
                        ' of 50, for example, a control at Top 560 is left out. The same limit
                        ' recurs in the other two placement scans.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d". The trailing d names the board
                            ' triangle's right side, which touches this piece when the piece sits
                            ' to its right.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            ' couleur_triangle runs for every candidate, before the distance test,
                            ' and couleur is read right after it, so the call must stay ahead of
                            ' the colour check.
                            Call couleur_triangle()
                            ' The drop window is 10 pixels around the spot 30 pixels right of the
                            ' candidate. For a candidate at Top 200 and Left 100, the piece is
                            ' accepted with Top 190 to 210 and Left 120 to 140.
                            If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left + 30) <= 10 And triangle42_5.Left - (ctrl.Left + 30) >= -10 Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                ' Colours 2 and 4 accept the right side here. The first in-range
                                ' candidate with any other value sends the piece home at once, and
                                ' later candidates are not tried.
                                If couleur = 2 Or couleur = 4 Then       'verification de la couleur
                                    chiffre = ("coul" & (Mid(triangle, 9, 12)) & "d")       'associer la couleur a l'une de ces variables
                                    ' chiffre is set just before chiffrage and chiffred is read
                                    ' just after it, so this order must be kept; chiffre2d becomes
                                    ' the first number of row 1.
                                    Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset, Top 200 and Left 130 in the
                                    ' example above, lets the neighbour scans that follow compare
                                    ' positions with plain equality instead of a tolerance.
                                    triangle42_5.Top = ctrl.Top 'POUR PLACER LE TRIANGLE SUR LA BONNE CASE.
                                    triangle42_5.Left = ctrl.Left + 30
                                    ' Enabled = False is the state the scans test when they look
                                    ' for fixed triangles. The post-snap rejection paths below set
                                    ' it back to True.
                                    triangle42_5.Enabled = False
                                    ' The loops do not stop here, so a later in-range candidate
                                    ' would run this block again and overwrite chiffre2d and the
                                    ' position.
                                    trg1 = 1
                                Else
                                    ' triangle42_2's Top and Left serve as this piece's home spot
                                    ' on every rejection path in the handler.
                                    triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE.
                                    triangle42_5.Left = triangle42_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next
        ' The right-hand neighbour is looked up only after a right-of snap: a disabled triangle
        ' exactly 30 pixels further right at the same Top touches the piece's right edge. Unlike
        ' the placement scan, this scan has no socle1 limit.
        If trg1 = 1 Then
            For c = 1 To 61       '^pour les 61 triangle.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c.ToString & "_" & d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then     'POUR LES TRIANGLE 
                            If ctrl2.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                ' Suffix g reads the neighbour's left side, which faces this
                                ' piece's right edge.
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                Call couleur_triangle()
                                ' With the piece snapped at Left 130 and Top 200, the neighbour
                                ' must sit at exactly Left 160 and Top 200; a neighbour one pixel
                                ' off is ignored.
                                If triangle42_5.Left + 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                    ' Colours 1 and 4 accept the g side. Any other value rejects
                                    ' the whole drop, even though the first contact was already
                                    ' accepted.
                                    If couleur = 1 Or couleur = 4 Then       'verification de la couleur
                                        chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "g")       'associer la couleur a l'une de ces variables
                                        Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                        ' chiffre3g is later paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the snap, so besides moving
                                        ' the piece home it re-enables the piece that the snap
                                        ' disabled.
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' For the lower neighbour, a disabled triangle exactly 53 pixels below with the same Left
        ' touches the piece's bottom edge, and its h side is read.
        If trg1 = 1 Then
            For f = 1 To 61       '^pour les 61 triangle.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f.ToString & "_" & g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then     'POUR LES TRIANGLE
                            If ctrl3.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                Call couleur_triangle()
                                ' For the piece at Top 200 and Left 130, the neighbour must be at
                                ' Top 253 and Left 130. The comparison groups as (Left = Left) =
                                ' True, which gives the same result as the plain equality.
                                If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left = True Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                    ' Any of 1, 2, 3 or 4 is accepted for the h side; only a value
                                    ' outside that set rejects.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then       'verification de la couleur
                                        chiffre = ("coul" & (Mid(triangle3, 9, 12)) & "h")       'associer la couleur a l'une de ces variables
                                        Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                        ' chiffre4h feeds row 3, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This occupancy test covers the names with suffixes 1, 3 and 5. A disabled control
        ' already at exactly this Top and Left means the spot is taken, and the drop is undone.
        ' The test runs whether or not a placement matched, and its Exit Sub skips the calculation
        ' window and the counter.
        For h = 1 To 61       '^pour les 61 triangle.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h.ToString & "_" & i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then 'POUR LES TRIANGLE 
                        If ctrl4.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.
                            ' triangle42_5 is itself in this name set, so the name test keeps the
                            ' piece from matching its own position.
                            If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                triangle42_5.Enabled = True
                                triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE.
                                triangle42_5.Left = triangle42_2.Left
                                triangle42_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created and shown for an accepted right-of drop. Timer2 and
        ' valide are set before any field of the window is filled.
        If trg1 = 1 Then

            Dim nouveaucalcul As New calculseul
            nouveaucalcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign for the rows: 1 is +, 2 is -, 3 is x and 4 is :. Any other
            ' value leaves the row's numbers and sign unset here.
            If operation = 1 Then
                ' Row 1 puts the board triangle's right digit first and this piece's left digit,
                ' 7, second.
                nouveaucalcul.chiffre1.Text = chiffre2d
                nouveaucalcul.chiffre2.Text = chiffre1g
                nouveaucalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Whichever value compares greater is written first. For chiffre2d = 4 against 7
                ' the test fails, so 7 - 4 is shown; on a tie chiffre1g is written first, which
                ' shows the same numbers.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd gives a value from 0 up to but not including 1. Doubled and plus 1, it lies
                ' from 1 up to but not including 3, and Int keeps 1 or 2, so the two factors swap
                ' order at random. Randomize reseeds the generator just before.
                mul = Int((1 - 0 + 1) * Rnd() + 1)
                If mul = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its two numbers the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was found; its left digit chiffre3g
            ' meets this piece's right digit chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    nouveaucalcul.chiffre3.Text = chiffre3g
                    nouveaucalcul.chiffre4.Text = chiffre1d
                    nouveaucalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((1 - 0 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when there is a lower neighbour; its h digit chiffre4h meets
            ' this piece's bottom digit chiffre1b, 3.
            If trh1 = 1 Then

                If operation = 1 Then
                    nouveaucalcul.chiffre5.Text = chiffre4h
                    nouveaucalcul.chiffre6.Text = chiffre1b
                    nouveaucalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaucalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((1 - 0 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaucalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h
                    End If
                    nouveaucalcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both numbers and in its answer box, and that
            ' box is disabled so nothing can be typed into it.
            If trd1 = 0 Then                             'pour mettre en avant
                nouveaucalcul.chiffre3.Text = "/"
                nouveaucalcul.chiffre4.Text = "/"
                nouveaucalcul.resultat2.Text = "/"
                nouveaucalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then                             'pour mettre en avant
                nouveaucalcul.chiffre5.Text = "/"
                nouveaucalcul.chiffre6.Text = "/"
                nouveaucalcul.resultat3.Text = "/"
                nouveaucalcul.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total box is also blanked with "/" and disabled,
            ' leaving only row 1.
            If trd1 = 0 And trh1 = 0 Then
                nouveaucalcul.total.Text = "/"
                nouveaucalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of the rows in use get nombrechiffre
            ' followed by " x", for example "3 x" for 3. Rows 2 and 3 get the labels only when
            ' those rows are present.
            If chiffremultiple = 1 Then
                nouveaucalcul.m1.Text = nombrechiffre & " x"
                nouveaucalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveaucalcul.m3.Text = nombrechiffre & " x"
                    nouveaucalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveaucalcul.m5.Text = nombrechiffre & " x"
                    nouveaucalcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The left-of placement is tried only when the right-of scan snapped nothing.
        If trg1 = 0 Then
            For a = 1 To 61       '^pour les 61 triangle.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a.ToString & "_" & b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then     'POUR LES TRIANGLE 
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                ' The g side is read here because the board triangle's left side
                                ' faces this piece's right edge.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                Call couleur_triangle()
                                ' The window is centred 30 pixels left of the candidate. For a
                                ' candidate at Top 200 and Left 100, the piece is accepted with
                                ' Top 190 to 210 and Left 60 to 80, and it snaps to Left 70.
                                If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left - 30) <= 10 And triangle42_5.Left - (ctrl.Left - 30) >= -10 Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                    ' Colours 1 and 4 accept. Any other value at the first
                                    ' in-range candidate sends the piece home and stops the
                                    ' handler.
                                    If couleur = 1 Or couleur = 4 Then       'verification de la couleur
                                        chiffre = ("coul" & (Mid(triangle, 9, 12)) & "g")       'associer la couleur a l'une de ces variables
                                        Call chiffrage()                    'pour avoir la valeur du chiffre du triangle vert
                                        chiffre2g = chiffreg                'chiffre2g = valeur du chiffre g de la case d 

                                        triangle42_5.Top = ctrl.Top 'POUR PLACER LE TRIANGLE SUR LA BONNE CASE.
                                        triangle42_5.Left = ctrl.Left - 30
                                        triangle42_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler clears it.
                                        gauche = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE
                                        triangle42_5.Left = triangle42_2.Left 'SI LA VERIFICATION EST FAUSSE pour l'instant
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the left-hand neighbour, with the piece at Left 70, a disabled triangle at
            ' exactly Left 40 and the same Top is checked on its d side for colours 2 or 4. It
            ' gives chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61       '^pour les 61 triangle.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c.ToString & "_" & d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then     'POUR LES TRIANGLE 
                                If ctrl2.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Call couleur_triangle()
                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                        If couleur = 2 Or couleur = 4 Then       'verification de la couleur
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "d")       'associer la couleur a l'une de ces variables
                                            Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' This re-enables the piece that the snap disabled, as
                                            ' on the other post-snap rejections.
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour is found exactly 53 pixels below with the same Left, and its
            ' chiffre4h goes to row 3.
            If trg2 = 1 Then
                For f = 1 To 61       '^pour les 61 triangle.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f.ToString & "_" & g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then     'POUR LES TRIANGLE
                                If ctrl3.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    Call couleur_triangle()
                                    If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left = True Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then       'verification de la couleur
                                            chiffre = ("coul" & (Mid(triangle3, 9, 12)) & "h")       'associer la couleur a l'une de ces variables
                                            Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same occupancy test as for the right-of placement. It runs even when the
            ' left-of scan matched nothing.
            For h = 1 To 61       '^pour les 61 triangle.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h.ToString & "_" & i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'POUR LES TRIANGLE 
                            If ctrl4.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.
                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True
                                    triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE.
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the window for a left-of drop, row 1 pairs the board triangle's left digit
            ' chiffre2g with this piece's right digit chiffre1d, 7.
            If trg2 = 1 Then

                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2g
                    nouveaucalcul.chiffre2.Text = chiffre1d
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The value that compares greater goes first, and a tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same coin toss between 1 and 2, and it decides which factor is
                    ' written first.
                    mul = Int((1 - 0 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right digit chiffre3d with this piece's left
                ' digit chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 - 0 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs chiffre4h with chiffre1b, the same pairing as in the right-of
                ' window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 - 0 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and locked in the same way as in the
                ' right-of window.
                If trd2 = 0 Then                             'pour mettre en avant
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then                             'pour mettre en avant
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, using trd2 and trh2 to decide rows 2
                ' and 3.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        ' The above placement is tried only when neither side placement matched. The piece must be
        ' dropped about 53 pixels above a board triangle and in line with it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61       '^pour les 61 triangle.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a.ToString & "_" & b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then     'POUR LES TRIANGLE 
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                ' The h side of the board triangle is read, the side that faces
                                ' this piece's bottom edge.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                Call couleur_triangle()
                                ' The test is on Top - ctrl.Top + 53. For a candidate at Top 300
                                ' and Left 100, the piece is accepted with Top 237 to 257 and Left
                                ' 90 to 110, then snaps to Top 247 and Left 100.
                                If triangle42_5.Top - ctrl.Top + 53 <= 10 And triangle42_5.Top - ctrl.Top + 53 >= -10 And triangle42_5.Left - ctrl.Left <= 10 And triangle42_5.Left - ctrl.Left >= -10 Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                    ' Every colour from 1 to 4 is accepted here; only some other
                                    ' value rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then       'verification de la couleur
                                        chiffre = ("coul" & (Mid(triangle, 9, 12)) & "h")       'associer la couleur a l'une de ces variables
                                        Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                        ' chiffre2h becomes the first number of row 1, facing
                                        ' chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle42_5.Top = ctrl.Top - 53 'POUR PLACER LE TRIANGLE SUR LA BONNE CASE.
                                        triangle42_5.Left = ctrl.Left
                                        triangle42_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE.
                                        triangle42_5.Left = triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour is at exactly Left minus 30 with the same Top, and its d
            ' side is checked for colours 2 or 4; chiffre3d goes to row 2.
            If trg3 = 1 Then

                For c = 1 To 61       '^pour les 61 triangle.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c.ToString & "_" & d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then     'POUR LES TRIANGLE 
                                If ctrl2.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Call couleur_triangle()
                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                        If couleur = 2 Or couleur = 4 Then       'verification de la couleur
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "d")       'associer la couleur a l'une de ces variables
                                            Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The right-hand neighbour at exactly Left plus 30 and the same Top is checked on its
            ' g side, accepting 1 or 4; any other value sends the piece home re-enabled. No scan
            ' below follows, because the snap has already placed the board triangle 53 pixels
            ' below.
            If trg3 = 1 Then
                For f = 1 To 61       '^pour les 61 triangle.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f.ToString & "_" & g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then     'POUR LES TRIANGLE
                                If ctrl3.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.

                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    Call couleur_triangle()
                                    If triangle42_5.Left + 30 = ctrl3.Left And triangle42_5.Top = ctrl3.Top Then  'ON VERIFIE POUR ACTIVER L'APPEL DE LA PROCEDURE VERIFICATION DU TRIANGLE DANS LE BON SENS!
                                        If couleur = 1 Or couleur = 4 Then       'verification de la couleur
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "g")       'associer la couleur a l'une de ces variables
                                            Call chiffrage()                    'pour avoir la valeur du chiffre du triangle bleu
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This occupancy test is the same as in the other two placements and runs whether or
            ' not the above scan matched.
            For h = 1 To 61       '^pour les 61 triangle.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h.ToString & "_" & i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then 'POUR LES TRIANGLE 
                            If ctrl4.Enabled = False Then  'TOUTE LES CASES QUI NE SONT PAS ENCORE COMPLETEES.
                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True
                                    triangle42_5.Top = triangle42_2.Top  'POUR REMETTRE LE TRIANGLE A SA PLACE.
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the window for an above drop, row 1 pairs the board triangle's h digit chiffre2h
            ' with this piece's bottom digit chiffre1b, 3.
            If trg3 = 1 Then

                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2h
                    nouveaucalcul.chiffre2.Text = chiffre1b
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((1 - 0 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h
                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d from the left neighbour with this piece's left digit
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 - 0 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 - 0 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h
                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" and their answer boxes disabled.
                If trd3 = 0 Then                        'pour mettre en avant
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then                             'pour mettre en avant
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' The multiplier labels for rows 2 and 3 follow trd3 and trh3.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' An accepted placement adds one to compteurtriangle, however many neighbours matched, and
        ' compteur shows the running total. Drops that left through an Exit Sub never reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no placement matched, the piece goes back to its home spot. It was never disabled
        ' on this path, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then                             'pour mettre à sa place le triangle sélectionne en cas d'erreur de la veification. Pour tous les triangle
            triangle42_5.Top = triangle42_2.Top
            triangle42_5.Left = triangle42_2.Left
        End If
    End Sub
End Class
