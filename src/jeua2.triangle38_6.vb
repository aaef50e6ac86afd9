' Handles the release of the draggable tile triangle38_6 on Panel1: a right click swaps it for
' triangle38_1, and any other button makes the handler try to attach it to a tile already fixed on
' the board. On success it opens a calculseul form filled with the arithmetic pairs formed by the
' touching edges. Attachment is tried in a fixed order: to the right of a fixed tile, then to its
' left, then below it. Each later mode runs only when the earlier ones attached nothing, so at
' most one form opens per drop. Each mode scans controls named triangleN_M and treats disabled
' ones as fixed tiles. It checks an edge by setting couleur1, calling couleur_triangle and reading
' couleur, and reads an edge digit by setting chiffre, calling chiffrage and reading chiffreg,
' chiffred or chiffreb.
Option Explicit On
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection sends the tile to triangle38_1's current Top and Left, so triangle38_1 must
    ''' sit at the tile's home spot for a rejected drop to land back there.
    ''' </summary>
    Private Sub triangle38_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_6.MouseUpEvent

        If e.button = 2 Then 'clic droit souris.
            ' Right click swaps this tile for triangle38_1. BringToFront keeps the shown tile
            ' drawn above the other controls of Panel1. The handler stops here and does not run the
            ' drop checks below.
            triangle38_6.Visible = False : triangle38_1.Visible = True : triangle38_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag. Any other value except 2 also reaches the placement checks
        ' below, but leaves _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False 'pass the mouse down field to false to stop draging.
        ' All nine flags must start at 0 on every release. trg1 to trg3 record which attachment
        ' mode succeeded and gate the later modes, while trd* and trh* decide which rows of the
        ' form are filled and which are blanked with "/".
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the tile's own edge digits: 9 on its left (g) edge, 8 on its right (d) edge
        ' and 4 on its h edge. Each is paired with the digit on the facing edge of a touching
        ' tile.
        chiffre1g = 9 : chiffre1d = 8 : chiffre1h = 4
        ' Mode 1 attaches the tile to the right of a fixed tile. Names run from triangle1_1 to
        ' triangle61_5 with odd second indices only, so triangle38_6 itself is never a candidate
        ' here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name is matched by walking every control of Panel1, so a name with no
                ' matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already fixed on the board. The drop
                        ' is considered only when the tile's Top lies above socle1.Top less one
                        ' triangle1_1 height; for example, with socle1.Top = 400 and a height of
                        ' 53, Top must be under 347.
                        If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle" and keeps the
                            ' rest of the name, so triangle12_3 gives couleur1 = "coul12_3d", the
                            ' key of that tile's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set right before the call and couleur is tested right
                            ' after it, so no other call may come between them.
                            call couleur_triangle()
                            ' This is a tolerance of 10 pixels each way around the slot 30 pixels
                            ' to the right of the fixed tile. Example: a fixed tile at Left 100,
                            ' Top 200 with the tile dropped at Left 135, Top 195 gives 135 - 130 =
                            ' 5 and 195 - 200 = -5, both in range, so the tile snaps to Left 130,
                            ' Top 200.
                            If (triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left + 30) <= 10 And triangle38_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colours 1 and 4 accept a tile on this right edge. Any other
                                ' colour rejects the whole drop at once, sending the tile home
                                ' before any form or counter update.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The digit for this right edge is read back from chiffred
                                    ' after chiffrage runs on the key placed in chiffre.
                                    call chiffrage()
                                    chiffre2d = chiffred 'attribue à la variable chiffre2d la valeur du chiffre qui est sur la case droite du 1er triangle.
                                    ' Snapping to the exact slot matters because the neighbour and
                                    ' overlap checks below compare positions with strict equality,
                                    ' not with the 10-pixel window.
                                    triangle38_6.Top = ctrl.Top
                                    triangle38_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as fixed, the same state the
                                    ' scans use to recognise board tiles. The loop keeps going, so
                                    ' later controls are tested against the snapped position.
                                    triangle38_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' This block looks for a neighbour to the right: a fixed tile exactly 30 pixels further
        ' right on the same Top, whose left (g) edge touches the tile's right edge and its digit
        ' 8.
        If trg1 = 1 Then 'si le triangle central (n°1) a été enlevé.

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                call couleur_triangle()
                                ' Exact equality is enough here because mode 1 has already snapped
                                ' the tile onto the grid.
                                If triangle38_6.Left + 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                    ' Colours 2 and 4 accept this edge. A mismatch undoes the
                                    ' placement: the tile goes home and is enabled again so it can
                                    ' be dragged, and the exit comes before any form or counter
                                    ' update.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        call chiffrage()
                                        chiffre3g = chiffreg 'attribue à la variable chiffre3g la valeur du chiffre qui est sur la case gauche du 4ème triangle.
                                        trd1 = 1 'le triangle 4 a été enlevé.
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This block looks for a neighbour above: a fixed tile exactly 53 pixels higher at the
        ' same Left, matched on its bottom (b) edge against the tile's h digit 4. Colours 3 and 4
        ' accept it.
        If trg1 = 1 Then 'si le triangle central (n°1) a été enlevé.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                call couleur_triangle()
                                If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        call chiffrage()
                                        chiffre4b = chiffreb 'attribue à la variable chiffre4b la valeur du chiffre qui est sur la case basse du 7ème triangle.
                                        trh1 = 1 'le triangle 7 a été enlevé.
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whatever mode 1 found. A fixed tile with an even index (2, 4 or
        ' 6) at exactly the tile's Top and Left means the slot is taken. triangle38_6 is excluded
        ' by name because, once snapped and disabled, it would match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                triangle38_6.Enabled = True
                                ' On overlap the tile is re-enabled and sent home. The exit comes
                                ' before the form is shown and before the counter is updated.
                                triangle38_6.Top = triangle38_1.Top : triangle38_6.Left = triangle38_1.Left
                                triangle38_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the form for mode 1. Row 1 always pairs the fixed tile's right digit
        ' chiffre2d with the tile's left digit 9; rows 2 and 3 are filled only for neighbours that
        ' were found.
        If trg1 = 1 Then 'si le triangle central (n°1) a été enlevé.
            ' A new calculseul is created on each successful drop and shown modelessly with Show,
            ' so the handler keeps running and fills the form's labels after it appears.
            Dim calcul As New calculseul : calcul.Show()
            If operation = 1 Then 'addition.
                ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :.
                ' Addition keeps a fixed order. Any other value of operation leaves the row's
                ' operands and sign untouched.
                calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g : calcul.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction.
                ' In a single-line If, every statement after Then up to Else belongs to Then, and
                ' the rest belongs to Else. The greater value by > goes first; with chiffre2d = 3
                ' and the tile's 9, 3 > 9 is false, so the form shows 9 - 3.
                If chiffre2d > chiffre1g Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication.
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks which
                ' operand is shown first. Randomize reseeds the generator on each call.
                Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                If mul = 1 Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then 'division.
                ' Division uses the same larger-first rule as subtraction, so 3 and 9 display as 9
                ' : 3.
                If chiffre2d > chiffre1g Then calcul.chiffre1.Text = chiffre2d : calcul.chiffre2.Text = chiffre1g Else calcul.chiffre1.Text = chiffre1g : calcul.chiffre2.Text = chiffre2d
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's left digit chiffre3g with the tile's right digit
            ' chiffre1d, which is 8.
            If trd1 = 1 Then
                If operation = 1 Then 'addition.
                    calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d : calcul.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction.
                    If chiffre3g > chiffre1d Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication.
                    Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                    If mul = 1 Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then 'division.
                    If chiffre3g > chiffre1d Then calcul.chiffre3.Text = chiffre3g : calcul.chiffre4.Text = chiffre1d Else calcul.chiffre3.Text = chiffre1d : calcul.chiffre4.Text = chiffre3g
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's bottom digit chiffre4b with the tile's h digit
            ' chiffre1h, which is 4.
            If trh1 = 1 Then
                If operation = 1 Then 'addition.
                    calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h : calcul.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction.
                    If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication.
                    Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                    If mul = 1 Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then 'division.
                    If chiffre4b > chiffre1h Then calcul.chiffre5.Text = chiffre4b : calcul.chiffre6.Text = chiffre1h Else calcul.chiffre5.Text = chiffre1h : calcul.chiffre6.Text = chiffre4b
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in every slot and has its result box disabled.
            ' Every statement after Then on this line runs only when the condition holds.
            If trd1 = 0 Then calcul.chiffre3.Text = "/" : calcul.chiffre4.Text = "/" : calcul.resultat2.Text = "/" : calcul.resultat2.Enabled = False
            If trh1 = 0 Then calcul.chiffre5.Text = "/" : calcul.chiffre6.Text = "/" : calcul.resultat3.Text = "/" : calcul.resultat3.Enabled = False
            ' The total box is disabled only when both extra rows are missing, leaving row 1 as
            ' the form's only operation.
            If trd1 = 0 And trh1 = 0 Then calcul.total.Text = "/" : calcul.total.Enabled = False
            ' With chiffremultiple = 1, each filled operand gets a label of nombrechiffre followed
            ' by " x", so nombrechiffre = 3 gives "3 x". m1 and m2 belong to row 1 and are always
            ' set; m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) & " x"
                calcul.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) & " x"
                    calcul.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) & " x"
                    calcul.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Mode 2 is tried only when mode 1 attached nothing. It attaches the tile 30 pixels to the
        ' left of a fixed tile, testing that tile's left (g) edge against colours 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                call couleur_triangle()
                                ' The same 10-pixel window is now centred on ctrl.Left - 30, so a
                                ' fixed tile at Left 100 accepts a drop with Left from 60 to 80.
                                If (triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10 And triangle38_6.Left - (ctrl.Left - 30) <= 10 And triangle38_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        call chiffrage()
                                        chiffre2g = chiffreg 'attribue à la variable chiffre2g la valeur du chiffre qui est sur la case gauche du 2 ème triangle.
                                        triangle38_6.Top = ctrl.Top
                                        triangle38_6.Left = ctrl.Left - 30
                                        triangle38_6.Enabled = False
                                        trg2 = 1 'le triangle 2 a été enlevé.
                                        ' gauche is set to 1 only here and is never reset in this
                                        ' handler.
                                        gauche = 1 'l'opérateur sera positionné à gauche dans Form calcul.
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This block looks for a neighbour further left: a fixed tile exactly 30 pixels left
            ' of the snapped tile, whose right (d) edge faces the tile's left digit 9. Colours 1
            ' or 4 accept it.
            If trg2 = 1 Then 'si le triangle central (n°2) a été enlevé.

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    call couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            call chiffrage()
                                            chiffre3d = chiffred 'attribue à la variable chiffre3d la valeur du chiffre qui est sur la case droite du 3 eme triangle.
                                            trd2 = 1 'le triangle 3 a été enlevé.
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This block looks for a neighbour above, as in mode 1: 53 pixels higher at the same
            ' Left, on the bottom edge, with colours 3 or 4. It stores into the same chiffre4b
            ' that mode 1 uses.
            If trg2 = 1 Then 'si le triangle central (n°2) a été enlevé.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    call couleur_triangle()
                                    If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            call chiffrage()
                                            chiffre4b = chiffreb 'attribue à la variable chiffre4b la valeur du chiffre qui est sur la case basse du 6 eme triangle.
                                            trh2 = 1 'le triangle 6 a été enlevé.
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as after mode 1, now run against the position set by
            ' mode 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top : triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the fixed tile's left digit chiffre2g with the tile's right digit 8. Row
            ' 2 pairs the left neighbour's right digit chiffre3d with 9, and row 3 pairs chiffre4b
            ' with 4.
            If trg2 = 1 Then 'si le triangle central (n°2) a été enlevé.
                Dim calcul2 As New calculseul : calcul2.Show()
                If operation = 1 Then 'addition.
                    calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d : calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction.
                    ' Larger-first ordering applies again: chiffre2g = 5 against 8 gives 8 - 5.
                    If chiffre2g > chiffre1d Then calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d Else calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication.
                    Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                    If mul = 1 Then calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d Else calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division.
                    If chiffre2g > chiffre1d Then calcul2.chiffre1.Text = chiffre2g : calcul2.chiffre2.Text = chiffre1d Else calcul2.chiffre1.Text = chiffre1d : calcul2.chiffre2.Text = chiffre2g
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'addition.
                        calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g : calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction.
                        If chiffre3d > chiffre1g Then calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g Else calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication.
                        Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                        If mul = 1 Then calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g Else calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division.
                        If chiffre3d > chiffre1g Then calcul2.chiffre3.Text = chiffre3d : calcul2.chiffre4.Text = chiffre1g Else calcul2.chiffre3.Text = chiffre1g : calcul2.chiffre4.Text = chiffre3d
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'addition.
                        calcul2.chiffre5.Text = chiffre4b : calcul2.chiffre6.Text = chiffre1h : calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction.
                        If chiffre4b > chiffre1h Then calcul2.chiffre5.Text = chiffre4b : calcul2.chiffre6.Text = chiffre1h Else calcul2.chiffre5.Text = chiffre1h : calcul2.chiffre6.Text = chiffre4b
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication.
                        Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                        If mul = 1 Then calcul2.chiffre5.Text = chiffre4b : calcul2.chiffre6.Text = chiffre1h Else calcul2.chiffre5.Text = chiffre1h : calcul2.chiffre6.Text = chiffre4b
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division.
                        If chiffre4b > chiffre1h Then calcul2.chiffre5.Text = chiffre4b : calcul2.chiffre6.Text = chiffre1h Else calcul2.chiffre5.Text = chiffre1h : calcul2.chiffre6.Text = chiffre4b
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are identical to mode 1's, driven here by trd2 and trh2.
                If trd2 = 0 Then calcul2.chiffre3.Text = "/" : calcul2.chiffre4.Text = "/" : calcul2.resultat2.Text = "/" : calcul2.resultat2.Enabled = False
                If trh2 = 0 Then calcul2.chiffre5.Text = "/" : calcul2.chiffre6.Text = "/" : calcul2.resultat3.Text = "/" : calcul2.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then calcul2.total.Text = "/" : calcul2.total.Enabled = False
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) & " x"
                    calcul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) & " x"
                        calcul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) & " x"
                        calcul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 is tried only when neither side attachment worked. It places the tile directly
        ' below a fixed tile, 53 pixels lower at the same Left, testing that tile's bottom (b)
        ' edge against colours 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                call couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. A fixed tile at Top 100,
                                ' Left 200 accepts a Top of 143 to 163 and a Left of 190 to 210,
                                ' and the tile then snaps to Top 153, Left 200.
                                If triangle38_6.Top - ctrl.Top - 53 <= 10 And triangle38_6.Top - ctrl.Top - 53 >= -10 And triangle38_6.Left - ctrl.Left <= 10 And triangle38_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        call chiffrage()
                                        chiffre2b = chiffreb 'attribue à la variable chiffre2b la valeur du chiffre qui est sur la case basse du 3 ème triangle.
                                        triangle38_6.Top = ctrl.Top + 53
                                        triangle38_6.Left = ctrl.Left
                                        triangle38_6.Enabled = False
                                        trg3 = 1 'le triangle 3 a été enlevé.
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This block looks for the lowered tile's left neighbour: a fixed tile exactly 30
            ' pixels left, on its right (d) edge, with colours 1 or 4. Its digit is stored in
            ' chiffre3d.
            If trg3 = 1 Then 'si le triangle central (n°3) a été enlevé.

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    call couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            call chiffrage()
                                            chiffre3d = chiffred 'attribue à la variable chiffre3d la valeur du chiffre qui est sur la case droite du 5 eme triangle.
                                            trd3 = 1 'le triangle 5 a été enlevé.
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This block looks for the right neighbour: a fixed tile exactly 30 pixels right, on
            ' its left (g) edge, with colours 2 or 4. In this mode trh3 flags this right
            ' neighbour, and its digit goes to chiffre4g.
            If trg3 = 1 Then 'si le triangle central (n°3) a été enlevé.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    call couleur_triangle()
                                    If triangle38_6.Left + 30 = ctrl3.Left And triangle38_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            call chiffrage()
                                            chiffre4g = chiffreg 'attribue à la variable chiffre4g la valeur du chiffre qui est sur la case gauche du 7 eme triangle.
                                            trh3 = 1 'le triangle 7 a été enlevé.
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check, run against the position set by mode 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top : triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the upper tile's bottom digit chiffre2b with the tile's h digit 4. Row 2
            ' pairs chiffre3d with 9, and row 3 pairs chiffre4g with 8.
            If trg3 = 1 Then 'si le triangle central (n°3) a été enlevé.
                Dim calcul3 As New calculseul : calcul3.Show()
                If operation = 1 Then 'addition.
                    calcul3.chiffre1.Text = chiffre2b : calcul3.chiffre2.Text = chiffre1h : calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction.
                    If chiffre2b > chiffre1h Then calcul3.chiffre1.Text = chiffre2b : calcul3.chiffre2.Text = chiffre1h Else calcul3.chiffre1.Text = chiffre1h : calcul3.chiffre2.Text = chiffre2b
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication.
                    Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                    If mul = 1 Then calcul3.chiffre1.Text = chiffre2b : calcul3.chiffre2.Text = chiffre1h Else calcul3.chiffre1.Text = chiffre1h : calcul3.chiffre2.Text = chiffre2b
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then 'division.
                    If chiffre2b > chiffre1h Then calcul3.chiffre1.Text = chiffre2b : calcul3.chiffre2.Text = chiffre1h Else calcul3.chiffre1.Text = chiffre1h : calcul3.chiffre2.Text = chiffre2b
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then 'addition.
                        calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g : calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction.
                        If chiffre3d > chiffre1g Then calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g Else calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication.
                        Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                        If mul = 1 Then calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g Else calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division.
                        If chiffre3d > chiffre1g Then calcul3.chiffre3.Text = chiffre3d : calcul3.chiffre4.Text = chiffre1g Else calcul3.chiffre3.Text = chiffre1g : calcul3.chiffre4.Text = chiffre3d
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then 'addition.
                        calcul3.chiffre5.Text = chiffre4g : calcul3.chiffre6.Text = chiffre1d : calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction.
                        If chiffre4g > chiffre1d Then calcul3.chiffre5.Text = chiffre4g : calcul3.chiffre6.Text = chiffre1d Else calcul3.chiffre5.Text = chiffre1d : calcul3.chiffre6.Text = chiffre4g
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication.
                        Randomize() : mul = CInt(Int((2 * Rnd()) + 1)) 'aléatoirement affiche 1 ou 2.
                        If mul = 1 Then calcul3.chiffre5.Text = chiffre4g : calcul3.chiffre6.Text = chiffre1d Else calcul3.chiffre5.Text = chiffre1d : calcul3.chiffre6.Text = chiffre4g
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division.
                        If chiffre4g > chiffre1d Then calcul3.chiffre5.Text = chiffre4g : calcul3.chiffre6.Text = chiffre1d Else calcul3.chiffre5.Text = chiffre1d : calcul3.chiffre6.Text = chiffre4g
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match those of the other modes, driven here by trd3 and trh3.
                If trd3 = 0 Then calcul3.chiffre3.Text = "/" : calcul3.chiffre4.Text = "/" : calcul3.resultat2.Text = "/" : calcul3.resultat2.Enabled = False
                If trh3 = 0 Then calcul3.chiffre5.Text = "/" : calcul3.chiffre6.Text = "/" : calcul3.resultat3.Text = "/" : calcul3.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then calcul3.total.Text = "/" : calcul3.total.Enabled = False
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = CStr(nombrechiffre) & " x"
                    calcul3.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = CStr(nombrechiffre) & " x"
                        calcul3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = CStr(nombrechiffre) & " x"
                        calcul3.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' When no mode attached, including a drop away from every fixed tile, the tile goes back
        ' to triangle38_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'si aucun triangle n'a été enlevé.
            triangle38_6.Top = triangle38_1.Top
            triangle38_6.Left = triangle38_1.Left
        End If
        
        ' Every rejection leaves through Exit Sub before this point, so the counter grows by
        ' exactly one per successful placement and compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'si au moins un triangle a été enlevé
            compteurtriangle = compteurtriangle + 1 : compteur.Text = CStr(compteurtriangle)
        End If
    End Sub

End Class
