' Handles the mouse release on the draggable triangle tile triangle12_1: a right click swaps it
' for triangle12_2, and any other release tries to lock it onto the board against a tile that is
' already placed. Three anchor directions are tried in turn: to the right of a placed tile, to its
' left, and above it. Each is gated by a colour code that the code reads from couleur after
' calling couleur_triangle with a side name in couleur1, and by a number it reads after calling
' chiffrage with the same kind of name in chiffre. Once the tile is snapped, its other neighbours
' are found at exact offsets of 30 pixels sideways and 53 pixels down, and an occupied slot is
' refused. An accepted placement opens a calculseul form whose rows pair this tile's side numbers
' with the touching sides' numbers under the arithmetic chosen by operation. A rejection sends the
' tile back to triangle12_2's position and leaves early, and a success increments
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires when a mouse button is released over triangle12_1. The handler reads and writes many
    ''' fields it does not declare, including the trg, trd and trh flags, the chiffre values,
    ''' couleur, operation and the loop variables. Its result therefore depends on what chiffrage
    ''' and couleur_triangle leave in those fields and on the current layout of Panel1.
    ''' </summary>
    Private Sub triangle12_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_1.MouseUpEvent
        'si clique bouton droit
        If e.button = 2 Then
            triangle12_1.Visible = 0
            triangle12_2.Visible = 1
            triangle12_2.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag by clearing _mouseDown. Releases of other buttons skip this
        ' step but still go through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release because every later block tests them. trg1,
        ' trg2 and trg3 record which anchor direction succeeded, and the matching trd and trh
        ' flags record whether the sideways and lower neighbours were also matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this tile's three sides: 1 on the side that faces a left-hand
        ' anchor, 3 on the side that faces a right-hand neighbour, and 9 on the side that faces
        ' the tile below. Each one is paired with the touching neighbour's number when a worksheet
        ' row is built.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1b = 9
        ' At most one of these worksheets is created per release. The second and third directions
        ' are tried only after the earlier ones found no anchor, so calcul2 and calcul3 can never
        ' both appear alongside calcul.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        'couleur a activer
        'pour chaque ligne
        For a = 1 To 61
            'colonne
            For b = 2 To 6 Step 2
                'si contrôle avec la couleur voulue existe
                triangle = "triangle" & a & "_" & b
                'si contrôle activé
                For Each ctrl In Panel1.Controls
                    ' Each control name is built as text and then searched for through all of
                    ' Panel1.Controls, so one pass costs 61 × 3 names times the number of
                    ' controls. Only the even suffixes 2, 4 and 6 are tried as anchors, which also
                    ' keeps triangle12_1, with suffix 1, from matching itself.
                    If ctrl.Name = triangle Then
                        'et s ' il est desactivé et s ' il est dans le socle
                        If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                            ' "triangle7_4" gives "7_4" and couleur1 becomes "coul7_4d", the name
                            ' of that tile's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' This call runs for every placed tile, before the distance test.
                            ' couleur is read right after it, so the call must leave the colour
                            ' code for couleur1 in couleur.
                            couleur_triangle()
                            ' This is a snap window of ±10 pixels around the point 30 pixels right
                            ' of the anchor at the same height. For an anchor at Left 100, Top
                            ' 200, a drop at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 =
                            ' −5, both inside the window, so the tile is accepted.
                            If (triangle12_1.Top - ctrl.Top <= 10) And (triangle12_1.Top - ctrl.Top >= -10) And (triangle12_1.Left - (ctrl.Left + 30) <= 10) And (triangle12_1.Left - (ctrl.Left + 30) >= -10) Then 'si la couleur voulue est dans la gamme voulue : d-g-b
                                ' Only codes 1 and 4 accept this joint. Any other code rejects the
                                ' drop, even though the tile is within reach.
                                If couleur = 1 Or couleur = 4 Then       '1 = d,2 = b, 4 = db
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre, and chiffred is copied
                                    ' into chiffre2d, which feeds the first row of the worksheet.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile moves to the exact grid spot, 30 pixels right of
                                    ' the anchor at the same Top. The neighbour and occupancy
                                    ' tests that follow depend on this, because they compare
                                    ' positions by exact equality rather than a tolerance.
                                    triangle12_1.Top = ctrl.Top
                                    triangle12_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the loops use to recognise other placed tiles.
                                    triangle12_1.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' On rejection the tile returns to triangle12_2's position,
                                    ' and the handler leaves before any worksheet or counter is
                                    ' touched. Enabled is not changed on this path.
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        'si triangle à gauche à colorier existe
        If trg1 = 1 Then
            ' This runs only after an anchor was found. It looks for a placed tile exactly 30
            ' pixels to the right whose g side must match. Unlike the anchor search, it makes no
            ' socle check.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'si le bouton à alpha 128
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because of the snap above.
                                ' Without the snap, a drop that was a few pixels off would never
                                ' find its neighbour.
                                If (triangle12_1.Left + 30 = ctrl2.Left) And (triangle12_1.Top = ctrl2.Top) Then
                                    ' Codes 3 and 4 accept this side. A mismatch undoes the snap,
                                    ' re-enables the tile so it can be dragged again, and exits
                                    ' before any worksheet appears.
                                    If couleur = 3 Or couleur = 4 Then       '1 = d,2 = b, 4 = bd
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired later with this tile's chiffre1d in
                                        ' the second row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        'si triangle en bas à colorier existe
        If trg1 = 1 Then
            ' The same check is made for the tile directly below. Its Top must be exactly 53
            ' greater at the same Left, and its h side must carry code 2 or 4. Its number goes to
            ' chiffre4h for the third row, and trh1 switches that row on.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'si le bouton à alpha 128
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle12_1.Top + 53 = ctrl3.Top) And (triangle12_1.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then       '1 = d,2 = b, 4 = bd
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        triangle12_1.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' This occupancy test runs whether or not an anchor was found. It scans the odd suffixes
        ' 1, 3 and 5, skipping triangle12_1 by name. If a placed tile sits at exactly the same Top
        ' and Left, the slot is taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                'si contrôle avec la couleur voulue existe
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        'si le bouton à alpha 128
                        If ctrl4.Enabled = 0 Then
                            If ((triangle12_1.Top = ctrl4.Top) And (triangle12_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_1")) Then
                                ' The tile is made draggable again and sent back to triangle12_2's
                                ' position. The exit comes before the worksheet and the counter,
                                ' so a taken slot produces neither.
                                triangle12_1.Enabled = 1
                                triangle12_1.Top = triangle12_2.Top
                                triangle12_1.Left = triangle12_2.Left
                                triangle12_1.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' The first worksheet is built only for a placement 30 pixels right of an anchor.
        If trg1 = 1 Then
            calcul = New calculseul
            ' The form is shown before its fields are filled, and its labels are then written
            ' directly on this instance.
            calcul.Show()
            ' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves the row's fields as the form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater is written first. For example,
                ' chiffre2d 5 and chiffre1g 1 give "5 - 1". An equal pair takes the Else branch,
                ' which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds, so the order of the two
                ' factors varies from one worksheet to the next.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the value that compares greater first. For example, 9 and 3
                ' give "9 : 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with this tile's
            ' chiffre1d, using the same operation rules as the first row.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, using the same
            ' operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in every field, and its result box is
            ' disabled. Only rows with a real joint stay editable.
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
            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' worksheet has a single line.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x"; a
            ' value of 3 gives "3 x". Labels of rows that were blanked are left untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'couleur dans l'autre sens b a d g h
        'triangle à nous
        'si triangle à droite possible
        If trg1 = 0 Then
            ' The second direction is tried only when no right-side placement happened. The tile
            ' must land about 30 pixels left of a placed tile and is judged against that tile's g
            ' side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'et s ' il est desactivé et s ' il est dans le socle
                            If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 pixel window, now centred on ctrl.Left −
                                ' 30. An anchor at Left 100 accepts drops from Left 60 to Left 80.
                                If (triangle12_1.Top - ctrl.Top <= 10) And (triangle12_1.Top - ctrl.Top >= -10) And (triangle12_1.Left - (ctrl.Left - 30) <= 10) And (triangle12_1.Left - (ctrl.Left - 30) >= -10) Then 'si la couleur voulue est dans la gamme voulue : d-g-b
                                    ' Only codes 3 and 4 accept this joint, and a mismatch sends
                                    ' the tile back without re-enabling it.
                                    If couleur = 3 Or couleur = 4 Then       '1 = d,2 = b, 4 = db
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's number. Because the anchor
                                        ' now lies to the right, it is later paired with this
                                        ' tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle12_1.Top = ctrl.Top
                                        triangle12_1.Left = ctrl.Left - 30
                                        triangle12_1.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'si triangle à droite à colorier existe
            If trg2 = 1 Then
                ' With the tile now 30 pixels left of the anchor, the other sideways neighbour is
                ' looked for 30 pixels further left. It is matched on its d side with codes 1 or
                ' 4, and its number goes to chiffre3d to pair with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'si contrôle avec la couleur voulue existe
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'si le bouton à alpha 128
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle12_1.Left - 30 = ctrl2.Left) And ((triangle12_1.Top = ctrl2.Top)) Then
                                        If couleur = 1 Or couleur = 4 Then       '1 = d,2 = b, 4 = bd
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            'si triangle en bas à colorier existe
            If trg2 = 1 Then
                ' The test for the tile below is the same as in the first direction. It fills
                ' chiffre4h again, this time with trh2 as its flag.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'si contrôle avec la couleur voulue existe
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'si le bouton à alpha 128
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle12_1.Top + 53 = ctrl3.Top) And (triangle12_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then       '1 = d,2 = b, 4 = bd
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' The occupancy test is repeated because this block may have moved the tile. It also
            ' runs when trg2 stayed 0.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'si le bouton à alpha 128
                            If ctrl4.Enabled = 0 Then
                                If ((triangle12_1.Top = ctrl4.Top) And (triangle12_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_1")) Then
                                    triangle12_1.Enabled = 1
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The second worksheet is filled like the first. Its rows pair chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, the value that compares greater goes first. For example,
                    ' chiffre2g 7 and chiffre1d 3 give "7 - 3".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' The second row appears only when a left-hand neighbour was matched, which is
                ' what trd2 records.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the same pair as the first worksheet's third row, chiffre4h
                ' with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules and the total rule match the first worksheet and are driven
                ' by trd2 and trh2.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as the first worksheet.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle en haut à nous
        'si triangle à droite et à gauche possible
        If trg1 = 0 And trg2 = 0 Then
            ' The third direction is tried only when both sideways anchors failed. The tile must
            ' sit about 53 pixels above a placed tile and is judged on that tile's h side with
            ' codes 2 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'et s ' il est desactivé et s ' il est dans le socle
                            If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test measures triangle12_1.Top − (ctrl.Top − 53). An anchor
                                ' at Top 300 accepts drops with Top from 237 to 257 and Left
                                ' within 10 of the anchor's Left.
                                If (triangle12_1.Top - ctrl.Top + 53 <= 10) And (triangle12_1.Top - ctrl.Top + 53 >= -10) And (triangle12_1.Left - ctrl.Left <= 10) And (triangle12_1.Left - ctrl.Left >= -10) Then 'si la couleur voulue est dans la gamme voulue : g
                                    If couleur = 2 Or couleur = 4 Then       '1 = h,2 = b, 4 = bh
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps to exactly one row height above the
                                        ' anchor, at the same Left, so the sideways tests that
                                        ' follow can use exact equality.
                                        triangle12_1.Top = ctrl.Top - 53
                                        triangle12_1.Left = ctrl.Left
                                        triangle12_1.Enabled = 0
                                        ' chiffre2h is later paired with chiffre1b in the first
                                        ' row of calcul3.
                                        trg3 = 1
                                    Else
                                        triangle12_1.Top = triangle12_2.Top
                                        triangle12_1.Left = triangle12_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'si triangle à droite à colorier existe
            If trg3 = 1 Then
                ' Sideways neighbours for this direction are checked on both sides. A tile 30
                ' pixels to the left, matched on its d side, fills chiffre3d, and a tile 30 pixels
                ' to the right, matched on its g side, fills chiffre3g. Either match sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'si contrôle avec la couleur voulue existe
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'si le bouton à alpha 128
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle12_1.Left - 30 = ctrl2.Left) And (triangle12_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then       '1 = d,2 = b, 4 = bd
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            'si triangle à droite à colorier existe
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'si contrôle avec la couleur voulue existe
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'si le bouton à alpha 128
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle12_1.Left + 30 = ctrl3.Left) And (triangle12_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle12_1.Top = triangle12_2.Top
                                            triangle12_1.Left = triangle12_2.Left
                                            triangle12_1.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' The occupancy test runs once more, after the vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'si contrôle avec la couleur voulue existe
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'si le bouton à alpha 128
                            If ctrl4.Enabled = 0 Then
                                If ((triangle12_1.Top = ctrl4.Top) And (triangle12_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle12_1")) Then
                                    triangle12_1.Enabled = 1
                                    triangle12_1.Top = triangle12_2.Top
                                    triangle12_1.Left = triangle12_2.Left
                                    triangle12_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The third worksheet's first row pairs chiffre2h with chiffre1b. Its second row, when
            ' trd3 is 1, shows chiffre3d against chiffre1g.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' The third row and its blanking below are driven by trh3, which was cleared at
                ' the start of the handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules and the total rule are the same as in the other worksheets,
                ' driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'si une feuille calcul ou plus
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows once for each release that produced a worksheet. Every early exit
            ' comes before this point, so rejected drops are never counted.
            compteurtriangle += 1
            ' compteurtriangle is assigned to Text through implicit conversion to a string.
            compteur.Text = compteurtriangle
        End If
        ' When no direction found an anchor, the tile goes back to triangle12_2's position. This
        ' path never disabled it, so it remains draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_1.Top = triangle12_2.Top
            triangle12_1.Left = triangle12_2.Left
        End If
    End Sub
End Class
