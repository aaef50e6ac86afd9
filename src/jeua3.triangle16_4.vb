' Handles the mouse release of the triangle16_4 piece on Panel1. A right click swaps it for
' triangle16_5. Any other button tests the piece against the disabled triangles named
' triangle{n}_{1,3,5}, trying three placements in turn: to the right of one, to its left, then
' below it. Each placement snaps within ±10 pixels, checks the colour code of the touching side
' through couleur1 and couleur_triangle, and reads its digit through chiffre and chiffrage; after
' a snap the other two sides are checked the same way. A complete placement opens a calculseul
' window filled with digit pairs and the sign chosen by operation, then raises compteurtriangle.
' Any refused contact or overlap sends the piece back to triangle16_1's position and leaves early.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle16_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_4.MouseUpEvent
        ' A right click swaps in triangle16_5 and leaves the handler, so the placement checks below
        ' do not run against triangle16_4.
        If e.button = vbRightButton Then
            ' Only visibility and z-order change here: triangle16_4 keeps its position, and none
            ' of the flags, digits or the counter below are touched by a right click.
            triangle16_4.Visible = False
            triangle16_5.Visible = True
            ' BringToFront puts triangle16_5 above any sibling controls that overlap it in the
            ' same container.
            triangle16_5.BringToFront()
            Exit Sub
        End If
        If e.button = vbLeftButton Then
            ' Only the left button clears _mouseDown. A middle or other button skips this line but
            ' still runs every placement check below.
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler, so they keep values from the previous
        ' release. They must be zeroed because the second and third attempts start only when trg1
        ' (and trg2) are 0, and the window rows are filled or blanked by testing trd and trh. trg
        ' marks the main snap, trd and trh the two neighbour matches, and the suffix names the
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits on triangle16_4's own g, d and h sides. Each is paired with the digit read
        ' from the placed triangle touching that side; for example, in the first attempt,
        ' chiffre2d is set against chiffre1g = 8.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 5
        'il se peut que le triangle de la deuxième rangée soit vide. Donc trg1 ne prend pas la valeur 1
        For a = 1 To 61
            ' Step 2 from 1 gives b = 1, 3, 5, so only odd-indexed triangles are candidates for
            ' contact.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                'une collision ne se détecte que s'il y avait déjà une collision
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, and a piece disables itself when it snaps,
                        ' so these are the triangles already placed. The height test needs the
                        ' piece to be more than one triangle above socle1: with socle1.Top = 500
                        ' and a height of 50, triangle16_4.Top must be under 450.
                        If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                            'si la couleur est égal à 3 ou 4 alors on s'occupe de ce triangle
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before couleur_triangle is called, and couleur is
                            ' tested only afterwards, so these steps must stay in this order.
                            couleur_triangle()
                            ' Tolerance window centred on ctrl.Left + 30 and ctrl.Top. With
                            ' ctrl.Left = 100 and ctrl.Top = 200, any Left from 120 to 140 and any
                            ' Top from 190 to 210 counts as touching.
                            If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left + 30) <= 10 And triangle16_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 and 4 accept contact on a d side. Any other code
                                ' refuses it.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same "coul…d" key, and chiffrage runs
                                    ' before chiffred is read. The result, chiffre2d, is the digit
                                    ' facing triangle16_4's g side.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies ctrl.Top and ctrl.Left + 30 exactly, which
                                    ' lets the neighbour tests below use exact equality. Disabling
                                    ' marks the piece as placed. The scan does not stop after a
                                    ' snap, so any later match compares against the snapped
                                    ' position and overwrites chiffre2d.
                                    triangle16_4.Top = ctrl.Top
                                    triangle16_4.Left = ctrl.Left + 30
                                    triangle16_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused colour returns the piece to triangle16_1's
                                    ' position and ends the handler, so no window opens and the
                                    ' counter does not change. Enabled is not changed here.
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour, checked only after a snap: a disabled odd-indexed triangle exactly
        ' 30 further right at the same Top. Its g side is read because it faces triangle16_4's d
        ' side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                'si la couleur est égal à 2 ou 4 alors on s'occupe de ce triangle
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match with no tolerance. With a snapped Left of 130 and
                                ' Top of 200, only a triangle at Left 160 and Top 200 qualifies.
                                If triangle16_4.Left + 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 accept contact on a g side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the window's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above disabled the piece, so a refused
                                        ' neighbour must re-enable it as well as move it back;
                                        ' otherwise it would sit at triangle16_1's position still
                                        ' disabled.
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'vérification si le triangle du dessous au milieu est en collision avec le triangle16_4
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                'si la couleur est égal à 1 ou 4 alors on s'occupe de ce triangle
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 accept contact on a b side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third row. The
                                        ' second attempt writes this same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'vérification si les triangles juste haut au triangle représentant l'opération posé, sont en collision avec le triangle16_4
        For h = 1 To 61
            ' Step 2 from 2 gives i = 2, 4, 6, the even-indexed names that the contact scans above
            ' never visit.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            'si les coordonnées du triangle16_4 sont égal aux coordonnées de l'un des triangles qui entourent le triangle16_4 et qui sont désactivés
                            'il faut réactivé le triangle16_4 celui-ci sera remis à sa place d'origine (triangle16_1)

                            If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then
                                ' This guard runs before any window is created, so an overlapping
                                ' placement leaves without showing calculseul or raising the
                                ' counter.
                                triangle16_4.Enabled = True
                                triangle16_4.Top = triangle16_1.Top
                                triangle16_4.Left = triangle16_1.Left
                                triangle16_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul window for a successful first attempt. Row one pairs chiffre2d with
        ' chiffre1g, row two pairs chiffre3g with chiffre1d, and row three pairs chiffre4b with
        ' chiffre1h. Rows with no matching neighbour are blanked further down.
        If trg1 = 1 Then
            ' A new instance is created on each successful release, and this handler never closes
            ' it, so earlier windows stay open alongside it.
            Dim calcul1 As New calculseul
            ' Show is non-modal, so the handler continues at once and fills the labels on the
            ' already visible window.
            calcul1.Show()
            ' operation 1 is addition, and the pair keeps a fixed order: the neighbour's digit
            ' first, triangle16_4's digit second.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 3 and chiffre1g = 8
                ' the test fails and the row reads 8 - 3. Equal values take the Else branch, which
                ' shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with about even odds. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction and shows ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour matched. It uses the same four
            ' operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the neighbour at Top - 53 matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Without a right-hand neighbour, row two's operands and result read "/" and the
            ' result box is disabled so it takes no input.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only row one exists, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre & " x" as a prefix;
            ' nombrechiffre = 3 gives "3 x". m1 and m2 are always set, while m3 to m6 are set only
            ' for rows that exist.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when the first did not snap: triangle16_4 lands to the left
        ' of a placed triangle, whose g side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'une collision ne se détecte que s'il y avait déjà une collision

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same precondition as before: only placed triangles count, and the
                            ' piece must be more than one triangle height above socle1.
                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                                'si la couleur est égal à 2 ou 4 alors on s'occupe de ce triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance window centred on ctrl.Left - 30. With ctrl.Left = 100
                                ' and ctrl.Top = 200, any Left from 60 to 80 and any Top from 190
                                ' to 210 is accepted.
                                If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left - 30) <= 10 And triangle16_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 accept contact on the placed triangle's g
                                    ' side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g faces triangle16_4's d side and is paired with
                                        ' chiffre1d in row one.
                                        chiffre2g = chiffreg
                                        triangle16_4.Top = ctrl.Top
                                        triangle16_4.Left = ctrl.Left - 30
                                        triangle16_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Same early return as the first attempt: no window and no
                                        ' count.
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            'premier triangle à droite par rapport au triangle16_4 ( soit les coordonnées du triangle16_4 + 30 sur la gauche et même coordonnée sur le y)
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'si la couleur est égal à 3 ou 4 alors on s'occupe de ce triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snap disabled the piece, so it is re-enabled as
                                            ' it goes back.
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'vérification si le triangle du dessous au milieu est en collision avec le triangle16_4
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'si la couleur est égal à 1 ou 4 alors on s'occupe de ce triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'vérification si les triangles juste haut au triangle représentant l'opération posé, sont en collision avec le triangle16_4
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'si les coordonnées du triangle16_4 sont égal aux coordonnées de l'un des triangles qui entourent le triangle16_4 et qui sont désactivés
                                'il faut réactivé le triangle16_4 celui-ci sera remis à sa place d'origine (triangle16_1)

                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then
                                    triangle16_4.Enabled = True
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    triangle16_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si on a trouvé une collision avec le triangle16_4 et un triangle se trouvant sur la droite horizontale de la rangée d'opération
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = CInt(Int(2 * Rnd() + 1))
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
                        mul = CInt(Int(2 * Rnd() + 1))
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules keyed to trd2 and trh2, identical to those used for the first
                ' window.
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
        ' Third attempt, reached only when neither side snap happened: triangle16_4 lands below a
        ' placed triangle, whose b side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'une collision ne se détecte que s'il y avait déjà une collision

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                                'si la couleur est égal à 1 ou 4 alors on s'occupe de ce triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Vertical window: Top - ctrl.Top must be within 10 of 53, and
                                ' Left within 10 of ctrl.Left. With ctrl.Top = 200 and ctrl.Left =
                                ' 100, Tops from 243 to 263 and Lefts from 90 to 110 pass.
                                If triangle16_4.Top - ctrl.Top - 53 <= 10 And triangle16_4.Top - ctrl.Top - 53 >= -10 And (triangle16_4.Left - ctrl.Left <= 10 And triangle16_4.Left - ctrl.Left >= -10) Then
                                    ' Codes 1 and 4 accept contact on a b side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap sets Top to ctrl.Top + 53 at ctrl.Left.
                                        ' chiffre2b, read just above, is paired with chiffre1h.
                                        triangle16_4.Top = ctrl.Top + 53
                                        triangle16_4.Left = ctrl.Left
                                        triangle16_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            'premier triangle à droite par rapport au triangle16_4 ( soit les coordonnées du triangle16_4 + 30 sur la gauche et même coordonnée sur le y)
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'si la couleur est égal à 3 ou 4 alors on s'occupe de ce triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour at exactly Left + 30, read on its g side into chiffre4g and
            ' paired with chiffre1d. This attempt has no Top - 53 check, because its main contact
            ' already sits at that offset.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'si la couleur est égal à 2 ou 4 alors on s'occupe de ce triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_4.Left + 30 = ctrl3.Left And triangle16_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' As in the other attempts, a refused neighbour after
                                            ' the snap re-enables the piece and sends it back.
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'vérification si les triangles juste haut au triangle représentant l'opération posé, sont en collision avec le triangle16_4
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'si les coordonnées du triangle16_4 sont égal aux coordonnées de l'un des triangles qui entourent le triangle16_4 et qui sont désactivés
                                'il faut réactivé le triangle16_4 celui-ci sera remis à sa place d'origine (triangle16_1)

                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then
                                    triangle16_4.Enabled = True
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    triangle16_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si on a trouvé une collision avec le triangle16_4 et un triangle se trouvant sur la droite horizontale de la rangée d'opération
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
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
                        mul = CInt(Int(2 * Rnd() + 1))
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules keyed to trd3 and trh3.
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
        ' No attempt snapped, so the piece returns to triangle16_1's position. Enabled is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_4.Top = triangle16_1.Top
            triangle16_4.Left = triangle16_1.Left

        End If
        ' Only a release that completes a placement gets here with a flag set, because every
        ' refusal leaves earlier. The count rises by one and compteur shows it, so 4 becomes 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
