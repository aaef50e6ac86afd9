' Handles the release of the triangle45_6 tile on the board in Panel1. It tries to snap the tile
' beside or under a tile already placed, checks every edge it then touches, and opens a calculseul
' form with one arithmetic pair per touching edge. Three placements are tried in order: to the
' right of a placed tile, to its left, then under it. Only the first that snaps is used, and the
' trg1, trg2 and trg3 flags record which one. Placed tiles are recognised by Enabled = False, and
' their edge values come from couleur_triangle and chiffrage through a key made of the control
' name plus an edge letter. A refused edge or an overlap sends the tile back to triangle45_1's
' position, and a successful placement raises the counter shown in compteur.
Imports AxTransPicture
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal
Imports System.Media
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over the tile. The trg/trd/trh flags are cleared below, but
    ''' chiffre2d, chiffre3g and the other neighbour values are not. Each of them is read only when
    ''' the flag set next to it in this same call is 1, so a value left over from an earlier drop is
    ''' never shown.
    ''' </summary>
    Private Sub triangle45_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_6.MouseUpEvent
        ' Right button: hide this tile and show triangle45_1 in front. The placement checks below do
        ' not run afterwards.
        If e.button = 2 Then
            triangle45_6.Visible = False
            triangle45_1.Visible = True
            ' BringToFront puts triangle45_1 on top of Panel1's z-order so it is not drawn behind
            ' tiles that overlap it.
            triangle45_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag. Any button other than the right one, for
        ' example the middle one, still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1/trg2/trg3 record the first edge for each placement mode, and trd* and trh* record
        ' the second and third edges found. All must start at 0 because the calculator rows, the
        ' "/" placeholders and the final counter depend on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Edge values of this tile: 2 on its g side, 2 on its d side and 8 on its h side. Each one
        ' is paired in the calculator with the value of the neighbour edge that faces it.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8

        ' Placement 1: the tile lands 30 px right of a placed tile. Only odd suffixes (_1, _3, _5)
        ' are scanned here. Each built name needs a full pass over Panel1.Controls to find the
        ' control, which makes 61 × 3 = 183 passes.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' Mid starting at position 9 skips the eight letters of "triangle", so
                ' triangle12_3 gives the key "coul12_3d". The length 12 only takes the rest of the
                ' name.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The drop counts only when the tile's Top is above socle1 by more than
                        ' one tile height. For example, socle1.Top 400 and a triangle1_1 height of
                        ' 53 require Top < 347.
                        If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 passes the key in. couleur, which is read right after this
                            ' call, decides whether this edge may join.
                            couleur_triangle()
                            ' Snap window is 10 px each way around the spot 30 px right of ctrl on
                            ' the same Top. Example: ctrl at Left 100, Top 200 and the tile at
                            ' Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left + 30) <= 10 And triangle45_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d edge accepts couleur 1 to 4. Any other value sends the
                                ' tile home and ends the handler, so placements 2 and 3 are never
                                ' tried after a refusal here.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key from chiffre. For a d key the result
                                    ' is taken from chiffred; the g and b branches use chiffreg
                                    ' and chiffreb.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'deplacement du chiffre 1"
                                    triangle45_6.Top = ctrl.Top
                                    triangle45_6.Left = ctrl.Left + 30
                                    ' Enabled = False is the same mark these scans use to
                                    ' recognise a placed tile, so from here on the tile counts as
                                    ' fixed.
                                    triangle45_6.Enabled = False
                                    ' The loop keeps running after a snap. A later match inside
                                    ' the window would overwrite the position and chiffre2d.
                                    trg1 = 1
                                Else
                                    'deplacement des numeros vers position origine
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    ' Enabled is not changed on this path and the counter is not
                                    ' raised.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second edge for placement 1 is a placed tile exactly 30 px to the right on the same Top.
        ' Exact equality works because the tile has just been moved onto ctrl's grid position.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour's g key is used because its g side faces this
                                ' tile's d side.
                                If triangle45_6.Left + 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                    ' The g edge joins only for couleur 1 or 4. Any other value
                                    ' undoes the placement, and Enabled is set back to True so the
                                    ' tile can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 fills row 2 of the calculator with chiffre3g
                                        ' against this tile's chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third edge for placement 1 is a placed tile exactly 53 px above with the same Left. Its
        ' b key is used, and only couleur 2 or 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' trh1 fills row 3 with chiffre4b against this tile's
                                        ' chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test over the even suffixes (_2, _4, _6). triangle45_6 is one of them, so its
        ' own name is excluded; otherwise it would always match its own position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This runs whatever trg1 is. On a clash the tile returns home before
                            ' any calculseul form is created and before the counter changes.
                            If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                triangle45_6.Enabled = True
                                triangle45_6.Top = triangle45_1.Top
                                triangle45_6.Left = triangle45_1.Left
                                triangle45_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form per successful placement. Row 1 always pairs the snapped neighbour's
        ' d value with this tile's g value, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the sign. 1 keeps a fixed order, 2 and 4 put whichever value
            ' compares larger first, and 3 picks the order at random.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 5 and chiffre1g 2 give "5 − 2". With equal values the Else
                ' branch runs, which shows the same number twice anyway.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                'alea des valeurs
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, each
                ' about half the time. Randomize reseeds from the system timer first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 follows the same rules as row 1, using chiffre3g and this tile's d value.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'alea des valeurs
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' Row 3 follows the same rules, using the value above (chiffre4b) and this tile's h
            ' value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'alea des valeurs
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' With no second edge, row 2 shows "/" and its answer box is disabled, so there is
            ' nothing to enter there.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With only row 1 filled, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets a "nombrechiffre x"
            ' label in front of it. For example, nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then
                calc.m1.Text = CStr(nombrechiffre) + " x"
                calc.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calc.m3.Text = CStr(nombrechiffre) + " x"
                    calc.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = CStr(nombrechiffre) + " x"
                    calc.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If

        End If

        ' Placement 2 is tried only when placement 1 did not snap: the tile lands 30 px left of a
        ' placed tile, and that tile's g key is used.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 gives a target of Left 70. A
                                ' tile at Left 62, Top 208 gives −8 and 8, so it snaps to Left 70,
                                ' Top 200.
                                If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left - 30) <= 10 And triangle45_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Same rule as a g edge in placement 1: couleur 1 or 4 joins,
                                    ' anything else sends the tile home and skips placement 3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_6.Top = ctrl.Top
                                        triangle45_6.Left = ctrl.Left - 30
                                        triangle45_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for placement 2 is on the other side: a placed tile exactly 30 px to the
            ' left. Its d key faces this tile's g side, and couleur 1 to 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Third edge for placement 2 uses the same rule as in placement 1: a tile 53 px above,
            ' its b key, and couleur 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as in placement 1. It runs here whether or not trg2 was set, and a
            ' clash again aborts before any form opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                    triangle45_6.Enabled = True
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Placement 2 calculator. Row 1 pairs chiffre2g with this tile's d value, row 2 pairs
            ' chiffre3d with its g value, and row 3 pairs chiffre4b with its h value.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'alea des valeurs
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row 2 for placement 2 uses the same operation rules as row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'alea des valeurs
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                ' Row 3 for placement 2 reuses chiffre4b and chiffre1h, just as placement 1 does.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'alea des valeurs
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and disabled boxes follow the same rules as in placement 1,
                ' but driven by trd2 and trh2.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The multiplier labels use the same rules, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calc.m1.Text = CStr(nombrechiffre) + " x"
                    calc.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calc.m3.Text = CStr(nombrechiffre) + " x"
                        calc.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = CStr(nombrechiffre) + " x"
                        calc.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Placement 3 runs only when neither earlier placement snapped: the tile lands 53 px below
        ' a placed tile, and that tile's b key is used.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 200, Left 100 and the tile at Top 258, Left
                                ' 96 give 258 − 200 − 53 = 5 and −4, so the tile snaps to Top 253,
                                ' Left 100.
                                If triangle45_6.Top - ctrl.Top - 53 <= 10 And triangle45_6.Top - ctrl.Top - 53 >= -10 And triangle45_6.Left - ctrl.Left <= 10 And triangle45_6.Left - ctrl.Left >= -10 Then
                                    ' The b edge joins only for couleur 2 or 4, the same rule as
                                    ' the third edge of the other placements.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_6.Top = ctrl.Top + 53
                                        triangle45_6.Left = ctrl.Left
                                        triangle45_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for placement 3 is a placed tile exactly 30 px to the left, using its d
            ' key with couleur 1 to 4. It fills row 2 against this tile's g value.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for placement 3 is a placed tile exactly 30 px to the right, using its g
            ' key with couleur 1 or 4. It is stored in chiffre4g and paired with this tile's d
            ' value in row 3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle45_6.Left + 30 = ctrl3.Left And triangle45_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test once more. A clash re-enables the tile and sends it home before
            ' the form opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                    triangle45_6.Enabled = True
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Placement 3 calculator. Row 1 pairs chiffre2b from the tile above with this tile's h
            ' value.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'alea des valeurs
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row 2 for placement 3 has the same layout as in placement 2: chiffre3d against
                ' chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'alea des valeurs
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                ' Row 3 for placement 3 differs from the other placements: it pairs chiffre4g from
                ' the right-hand neighbour with this tile's d value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'alea des valeurs
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Placeholders for placement 3 are driven by trd3 and trh3.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' Multiplier labels for placement 3 are gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calc.m1.Text = CStr(nombrechiffre) + " x"
                    calc.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calc.m3.Text = CStr(nombrechiffre) + " x"
                        calc.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = CStr(nombrechiffre) + " x"
                        calc.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' No placement snapped, for example when the tile was dropped too low or away from any
        ' placed tile, so it returns to triangle45_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'repositionnement du triangle
            'deplacement des numeros vers position origine
            triangle45_6.Top = triangle45_1.Top
            triangle45_6.Left = triangle45_1.Left
        End If

        ' The counter rises only on a placement that reached the end of the handler. Every Exit
        ' Sub above skips this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
