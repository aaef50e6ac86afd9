' Decides, when the mouse is released over the triangle58_1 piece, whether the piece may stay
' where it was dropped on Panel1. A right-button release swaps it for triangle58_2. Any other
' release tries three anchor positions in turn against placed, disabled triangles: right of one,
' left of one, then above one, each with a 10-pixel snap and a couleur check. An anchored piece
' then reads exact-position neighbours through chiffrage, passes an overlap test and opens a
' calculseul form with one operation row per matched neighbour. Each rejection sends the piece
' back to triangle58_2's position and leaves; a kept piece increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works entirely on form-level state: the tr* flags, the chiffre* numbers, couleur1, couleur
    ''' and chiffre are set and read across the helper calls, so the order of assignments and calls
    ''' inside each block matters. couleur_triangle and chiffrage take no arguments; the handler
    ''' sets couleur1 or chiffre just before each call and reads couleur, chiffred, chiffreg or
    ''' chiffreh just after it.
    ''' </summary>
    Private Sub triangle58_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_1.MouseUpEvent
        ' Button code 2 is the right button and 1 is the left. After the swap below, the rest of the
        ' handler does not run for a right-button release.
        If e.button = 2 Then            ' Démêle les événements avec clic droit de la souris 1

            ' The swap leaves this piece hidden and puts triangle58_2 above the other controls.
            ' triangle58_2's Top and Left are also the home position that every rejection path
            ' further down copies back into triangle58_1.
            triangle58_1.Visible = False
            triangle58_2.Visible = True
            triangle58_2.BringToFront()
            Exit Sub

        End If

        ' The left button release clears _mouseDown. The placement checks below run for any button
        ' but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Clears the match flags left from the previous release. The digit names the anchor case
        ' (1 right of an anchor, 2 left of one, 3 above one); trg marks the anchor itself, trd a
        ' side neighbour and trh the neighbour 53 pixels lower. Later blocks only ever set these
        ' to 1, so without this reset a stale 1 would open a form for a drop that matched nothing.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' triangle58_1's own three numbers, fixed at 1, 8 and 1. Each row of the calculation form
        ' pairs one of them with a number read from a neighbour: chiffre1g and chiffre1d with side
        ' neighbours, chiffre1b with the one vertically adjacent.
        chiffre1g = 1                      ' Numéro de triangle de la grille qu'on va rechercher
        chiffre1d = 8                      ' Années supérieures
        chiffre1b = 1                      ' Années inférieures

        ' Commence sur la case 1-2 donc toujours la  colonne de gauche

        For a = 1 To 61                                                     ' à 64 s'il n'y a pas le onzième
            For b = 2 To 6 Step 2
                ' CStr turns the counters into text, so a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls                   ' ctrl représente chaque contrôle trouvé d'où chiffre car il y en a plusieurs.
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as anchors, and only those whose Top lies
                        ' above socle1.Top minus one triangle1_1 height: with socle1.Top at 500
                        ' and a height of 40, a candidate needs Top below 460. The neighbour
                        ' searches further down apply no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the number pair; 12 is only an upper length. For triangle7_4 the
                            ' tail is "7_4", so couleur1 becomes "coul7_4d". The suffix letter (d,
                            ' g or h) changes with the direction being checked.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"   'aller chercher que la partie uniquement coul33_31 pour couleur33_31_d 
                            ' couleur1 is assigned before this call and couleur is read only after
                            ' it returns. Because the call comes before the position test, the
                            ' colour lookup runs for every placed candidate, even those far
                            ' outside snapping distance.
                            couleur_triangle()
                            ' Snap test: the piece's Top must be within 10 pixels of the anchor's
                            ' Top and its Left within 10 pixels of anchor Left + 30. With an
                            ' anchor at Left 100, Top 200 and a drop at Left 137, Top 192, the
                            ' differences are 7 and -8, both in range, so the piece snaps to Left
                            ' 130, Top 200; a drop at Left 141 gives 11 and is ignored.
                            If triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10 And triangle58_1.Left - (ctrl.Left + 30) <= 10 And triangle58_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts this anchor. Any other value
                                ' rejects the drop outright instead of moving on to the remaining
                                ' candidates.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same "coul…d" name so chiffrage can produce
                                    ' the anchor's number, which is read back from chiffred and
                                    ' kept in chiffre2d for the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the side, lower and
                                    ' overlap searches that follow compare positions with = and no
                                    ' tolerance, so they only find neighbours once the piece sits
                                    ' exactly on the grid.
                                    triangle58_1.Top = ctrl.Top
                                    triangle58_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same convention
                                    ' the scans use for every other triangle. Later rejections
                                    ' therefore have to set Enabled back to True.
                                    triangle58_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong couleur on the anchor returns the piece to
                                    ' triangle58_2's position and leaves, so no form opens and
                                    ' compteurtriangle is unchanged.
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Side neighbour for case 1: a placed triangle exactly 30 pixels further right on the same
        ' row. A neighbour one pixel off is simply not found, and the second calculation row then
        ' stays empty; that is not a rejection.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then                                ' recherche du 1er chiffre de la colonne de droite
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"    ' rechercher du triangle qu'il faut le g 
                                couleur_triangle()
                                If triangle58_1.Left + 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then
                                    ' This edge accepts only couleur 3 or 4, a narrower set than
                                    ' the anchor's 1 to 4. For instance, couleur 2 on the
                                    ' right-hand neighbour rejects the whole drop even though the
                                    ' anchor matched.
                                    If couleur = 3 Or couleur = 4 Then    ' Si le triangle de droite adjacent correspond à celui qui est déclenché
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is copied into chiffre3g, which the second
                                        ' calculation row pairs with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        ' Re-enables the piece, undoing the disabling done when it
                                        ' snapped, so it is no longer marked as placed.
                                        triangle58_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour for case 1: a placed triangle whose Top is exactly 53 pixels lower at
        ' the same Left, so a piece snapped at Top 200 looks for one at Top 253. Only couleur 2 or
        ' 4 accepts it, and its number goes to chiffre4h for the third row.
        If trg1 = 1 Then                   'pour le 4ème triangle de la grille i.e celui où les chiffres sont multipliés
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"    ' rechercher du triangle qu'il faut le h 
                                couleur_triangle()
                                If triangle58_1.Top + 53 = ctrl3.Top And triangle58_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        triangle58_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test: names with odd suffixes 1, 3 and 5 are checked for a placed triangle at
        ' exactly the piece's Top and Left. Finding one means the spot is taken, so the piece goes
        ' home re-enabled and the handler leaves before any form opens, even if the flags above
        ' are already 1.
        For h = 1 To 61                                                      ' remettre sur la case de départ
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle58_1 itself fits this name pattern (58 with suffix 1) and,
                            ' once snapped, is disabled at its own position. Without the name
                            ' exclusion, every successful snap would be rejected here.
                            If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                triangle58_1.Enabled = True
                                triangle58_1.Top = triangle58_2.Top
                                triangle58_1.Left = triangle58_2.Left
                                triangle58_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '******** Maintenant que nous avons les chiffres des trois triangles on peut passer au calcul *********

        If trg1 = 1 Then                      ' pour les triangles du haut
            ' Show is modeless, so the form appears at once and this handler keeps running to fill
            ' its labels and update the counter. Every accepted drop creates a new calculseul
            ' instance.
            Dim calcul As New calculseul                             ' On ouvre la feuille
            calcul.Show()
            ' operation selects the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value leaves chiffre1, chiffre2 and signe1 as the form created them.
            If operation = 1 Then                                    ' calculs avec additions
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the expected result is never
                ' negative: chiffre2d 3 and chiffre1g 1 give 3 - 1. Equal numbers fall to the Else
                ' branch, giving 1 - 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal chance; that picks which factor is shown first. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so chiffre2d 4 and
                ' chiffre1g 1 read 4 : 1. The order alone does not make the quotient a whole
                ' number.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' succession du calcul d'opérations pour le triangle de droite du haut
            If trd1 = 1 Then
                ' The second row pairs the right-hand neighbour's chiffre3g with the piece's
                ' chiffre1d, using the same per-operation ordering as the first row. When trd1 is
                ' 0, the placeholders set below fill this row instead.
                If operation = 1 Then                                    ' calculs avec additions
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
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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

            ' The third row pairs chiffre4h from the lower neighbour with chiffre1b under the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then                                    ' calculs avec additions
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
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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

            ' A missing side neighbour turns its row into "/" marks and disables resultat2, so the
            ' row shows as unused and cannot take input.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False

            End If
            ' The same treatment applies to the lower row and resultat3 when no neighbour below
            ' was matched.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' total is disabled only when both optional rows are missing. With either one present
            ' it stays enabled alongside that row's result box.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each pair of m labels shows nombrechiffre followed by "
            ' x". m1 and m2 are always set; the others are set only for rows that have a
            ' neighbour, so unused rows keep their labels as created.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"                   'first label for changing the first number 
                calcul.m2.Text = nombrechiffre & " x"                   'first label for changing the second number 
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"                   'first label for changing the first number 
                    calcul.m4.Text = nombrechiffre & " x"                   'first label for changing the second number  
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '******************  Clavier des triangles situés sur la colonne de gauche   ****************

        If trg1 = 0 Then
            ' Anchor case 2 is reached only when case 1 found nothing. It tests whether the piece
            ' sits 30 pixels to the left of a placed triangle, using the same name scan and height
            ' filter.
            For a = 1 To 61                                                     ' à 64 s'il n'y a pas le onzième
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls                   ' ctrl représente chaque contrôle trouvé d'où chiffre car il y en a plusieurs.
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"   'aller chercher que la partie uniquement coul33_31 pour couleur33_31_d 
                                couleur_triangle()
                                ' The target is anchor Left - 30. An anchor at Left 100, Top 200
                                ' accepts drops with Left 60 to 80 and Top 190 to 210, and the
                                ' piece then snaps to Left 70, Top 200. The lookup name ends in g
                                ' here, and only couleur 3 or 4 accepts.
                                If triangle58_1.Top - ctrl.Top <= 10 And triangle58_1.Top - ctrl.Top >= -10 And triangle58_1.Left - (ctrl.Left - 30) <= 10 And triangle58_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_1.Top = ctrl.Top
                                        triangle58_1.Left = ctrl.Left - 30
                                        triangle58_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '******************  Clavier des triangles situés sur la colonne de droite   ****************
            If trg2 = 1 Then
                ' The side neighbour for case 2 sits exactly 30 pixels further left of the snapped
                ' piece. Any couleur from 1 to 4 accepts it, and its number goes to chiffre3d for
                ' the second row.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then                                ' recherche du 1er chiffre de la colonne de droite
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"    ' rechercher du triangle qu'il faut le d 
                                    couleur_triangle()
                                    If triangle58_1.Left - 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then    ' Si le triangle de droite adjacent correspond à celui qui est déclenché
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour for case 2 follows the case 1 rule: exactly 53 pixels lower at
            ' the same Left, couleur 2 or 4, number into chiffre4h, and trh2 set.
            If trg2 = 1 Then                      'pour le 2ème triangle de la grille où les chiffres sont multipliés
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"    ' rechercher du triangle qu'il faut le h 
                                    couleur_triangle()
                                    If triangle58_1.Top + 53 = ctrl3.Top And triangle58_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as in case 1, including the exclusion of triangle58_1's own name.
            ' It also runs when trg2 is 0, and then compares the unsnapped drop position.
            For h = 1 To 61                                                      ' remettre sur la case de départ
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '******** Maintenant que nous avons les chiffres des trois triangles on peut passer au calcul *********

            If trg2 = 1 Then
                ' Case 2 rows mirror case 1 with the sides swapped: the anchor's chiffre2g pairs
                ' with chiffre1d and the side neighbour's chiffre3d pairs with chiffre1g. The
                ' lower row is built the same way as before.
                Dim calcul As New calculseul                             ' On ouvre la feuille
                calcul.Show()
                If operation = 1 Then                                    ' calculs avec additions
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1d is 8, so for subtraction a chiffre2g of 6 fails this test and the
                    ' Else branch shows 8 - 6; a chiffre2g of 9 would show 9 - 8.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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
                If trd2 = 1 Then
                    If operation = 1 Then                                    ' calculs avec additions
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' chiffre1g is 1, so this test sends any chiffre3d above 1 to the first
                        ' position; only a chiffre3d of 1 or less reaches the Else branch.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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
                    If operation = 1 Then                                    ' calculs avec additions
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
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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

                ' Unmatched rows get the same "/" placeholders and disabled result boxes as in
                ' case 1.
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

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"                   'first label for changing the first number 
                    calcul.m2.Text = nombrechiffre & " x"                   'first label for changing the second number 
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"                   'first label for changing the first number 
                        calcul.m4.Text = nombrechiffre & " x"                   'first label for changing the second number 
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '******************  Clavier des triangles situés sur la colonne de droite   ****************
        If trg1 = 0 And trg2 = 0 Then
            ' Anchor case 3 is reached only when neither side anchor matched. It tests whether the
            ' piece sits 53 pixels above a placed triangle at the same Left.
            For a = 1 To 61                                                     ' à 64 s'il n'y a pas le onzième
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls                   ' ctrl représente chaque contrôle trouvé d'où chiffre car il y en a plusieurs.
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"   'aller chercher que la partie uniquement coul33_31 pour couleur33_31_d 
                                couleur_triangle()
                                ' Adding 53 shifts the target to anchor Top - 53. With an anchor
                                ' at Left 100, Top 300 and a drop at Left 104, Top 250, the
                                ' vertical difference is 250 - 300 + 53 = 3 and the horizontal one
                                ' is 4, so the piece snaps to Left 100, Top 247.
                                If triangle58_1.Top - ctrl.Top + 53 <= 10 And triangle58_1.Top - ctrl.Top + 53 >= -10 And triangle58_1.Left - ctrl.Left <= 10 And triangle58_1.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 2 or 4 accepts this anchor, the same set the
                                    ' lower-neighbour checks use in cases 1 and 2. Its number is
                                    ' kept in chiffre2h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle58_1.Top = ctrl.Top - 53
                                        triangle58_1.Left = ctrl.Left
                                        triangle58_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_1.Top = triangle58_2.Top
                                        triangle58_1.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '******************  Clavier des triangles situés sur la colonne de droite   ****************
            If trg3 = 1 Then
                ' Side neighbour exactly 30 pixels to the left of the snapped piece. Any couleur
                ' from 1 to 4 accepts it, and its number lands in chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then                                ' recherche du 1er chiffre de la colonne de droite
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"    ' rechercher du triangle qu'il faut le d 
                                    couleur_triangle()
                                    If triangle58_1.Left - 30 = ctrl2.Left And triangle58_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then    ' Si le triangle de droite adjacent correspond à celui qui est déclenché
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then                      'pour le 3ème triangle de la grille i.e celui où les chiffres sont multipliés
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"    ' rechercher du triangle qu'il faut le g 
                                    couleur_triangle()
                                    ' Side neighbour exactly 30 pixels to the right, accepted only
                                    ' for couleur 3 or 4. A match sets the same trd3 flag as the
                                    ' left-hand search.
                                    If triangle58_1.Left + 30 = ctrl3.Left And triangle58_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle58_1.Top = triangle58_2.Top
                                            triangle58_1.Left = triangle58_2.Left
                                            triangle58_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test for case 3, identical to the other two, run before any form opens.
            For h = 1 To 61                                                      ' remettre sur la case de départ
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_1.Top = ctrl4.Top And triangle58_1.Left = ctrl4.Left And ctrl4.Name <> "triangle58_1" Then
                                    triangle58_1.Enabled = True
                                    triangle58_1.Top = triangle58_2.Top
                                    triangle58_1.Left = triangle58_2.Left
                                    triangle58_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '******** Maintenant que nous avons les chiffres des trois triangles on peut passer au calcul *********

            If trg3 = 1 Then
                ' Case 3's first row pairs the anchor's chiffre2h with chiffre1b, so with
                ' operation 1 and chiffre2h 5 it reads 5 + 1. The second row pairs chiffre3d with
                ' chiffre1g.
                Dim calcul As New calculseul                             ' On ouvre la feuille
                calcul.Show()
                If operation = 1 Then                                    ' calculs avec additions
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then                                    ' calculs avec additions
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
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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
                If trh3 = 1 Then
                    If operation = 1 Then                                    ' calculs avec additions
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
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then                                      ' alterner multiplication où chiffre1 x chiffre 2 et l'inverse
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

                ' Rows without a matched neighbour get "/" placeholders and disabled result boxes,
                ' as in the other two cases.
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

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"                   'first label for changing the first number 
                    calcul.m2.Text = nombrechiffre & " x"                   'first label for changing the second number 
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"                   'first label for changing the first number 
                        calcul.m4.Text = nombrechiffre & " x"                   'first label for changing the second number  
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because case 2 runs only when case 1 failed
        ' and case 3 only when both failed. Each accepted drop therefore adds exactly one to
        ' compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Finding no anchor is not a rejection with an early exit. The piece simply returns to
        ' triangle58_2's position at the end, and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_1.Top = triangle58_2.Top                        'au retour si aucun triangle trouvé, retrouver la postion initiale
            triangle58_1.Left = triangle58_2.Left
        End If

    End Sub

End Class
