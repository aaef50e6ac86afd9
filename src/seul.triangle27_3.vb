' Handles the mouse release of the draggable piece triangle27_3 on the seul form. A right click
' swaps it for triangle27_4; any other release tries to snap it beside a placed piece and check
' its edges. Three placements are tried in order: to the right of an anchor, to its left, then
' above it. Each one matches this piece's fixed side numbers (7 left, 5 right, 4 bottom) against
' its neighbours through the helpers couleur_triangle and chiffrage, which read and write
' form-level fields such as couleur1, couleur, chiffre and chiffred/chiffreg/chiffreh. A colour
' clash or an occupied spot sends the piece back to triangle27_2's position and ends the handler.
' A successful snap opens a new calculseul window with one operation row per touching edge and
' adds one to the placed-piece counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle27_3, whichever button was pressed; only buttons 1
    ''' and 2 get special handling before the snapping logic.
    ''' </summary>
    Private Sub triangle27_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_3.MouseUpEvent

        ' The right button swaps this piece for triangle27_4 and brings that one to the front. The
        ' rest of the handler does not run for triangle27_3, which is now hidden.
        If e.button = 2 Then
            triangle27_3.Visible = False
            triangle27_4.Visible = True
            triangle27_4.BringToFront()
            ' Leaving here means a right click never snaps, never opens a calculation window and
            ' never changes the counter.
            Exit Sub

        End If

        ' Only the left button clears _mouseDown. Any other button that is not 2 still falls
        ' through to the snapping logic with _mouseDown left as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If



        ' The tr flags are form-level and decide which calculseul rows get filled, so they must be
        ' cleared on every release. trg1, trg2 and trg3 record a snap to the right of, to the left
        ' of, or above an anchor. trd1, trd2 and trd3 record a side neighbour found for that
        ' placement, and trh1, trh2 and trh3 a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's left, right and bottom sides. Every operation row
        ' pairs one of them with the number on the touching side of a neighbour.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 4

        ' First placement attempt. Each name from triangle1_2 to triangle61_6 with an even suffix
        ' is built and looked up by a full pass over Panel1.Controls, which makes 183 passes in
        ' all. A name with no matching control simply finds nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString ' cette variable "triangle" prend comme valeur "triangle7_6" si a=7 et b=6

                For Each ctrl In Panel1.Controls ' "ctrl" prend successivement toutes les valeurs des controls situés dans la panel1

                    If ctrl.Name = triangle Then ' "ctrl" prend successivement toutes les valeurs des noms des controls situés dans la panel1. Si on trouve le control qui porte le nom de triangle7_6 par exemple, on entre dans le IF.
                        ' A piece whose top is within one triangle1_1 height of socle1's top, or
                        ' lower, is never used as an anchor. The neighbour searches further down
                        ' do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then ' Si ce control est disabled et que sa valeur Top est < à celle de socle1
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the suffix. For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" ' On appelle le nom du triangle à droite du triangle7_6 et on stocke cette valeur dans couleur1 (exemple "coul7_6d")
                            ' The order matters: couleur1 has to be set before this call, because
                            ' the couleur value tested a few lines below comes from it.
                            couleur_triangle() ' On entre dans ce programme pour connaitre le nom de la couleur correspondante
                            ' Example: with an anchor at Left 100 and Top 200, a piece dropped at
                            ' Left 136 and Top 195 gives 136 - 130 = 6 and 195 - 200 = -5. Both
                            ' are within ±10, so the piece snaps to Left 130 and Top 200.
                            If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left + 30) <= 10 And triangle27_3.Left - (ctrl.Left + 30) >= -10 Then ' Si le scotch est placé sur le même Top et le même left que n'importe quel control enabled = false (à 10 pixels près)
                                If couleur = 1 Or couleur = 4 Then ' "couleur" prend la valeur 1 si le nom de la couleur correspondante finit par "d" ou 4 si c'est "h"
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" ' On stocke la valeur du nom du control ("chiffre" prend la valeur "coul7_6d")
                                    ' chiffrage reads chiffre, so chiffre must be assigned just
                                    ' before the call. Its result for a "d" name is read back from
                                    ' chiffred.
                                    chiffrage() ' On entre dans ce programme pour connaitre le chiffre du triangle
                                    chiffre2d = chiffred ' "chiffre2d" prend la valeur du nombre du triangle (par exemple 4 si le chiffre est un 4)
                                    triangle27_3.Top = ctrl.Top ' placer le scotch à la place du control
                                    triangle27_3.Left = ctrl.Left + 30
                                    ' Enabled = False is the test this handler uses to recognise
                                    ' placed pieces. The scan keeps running afterwards, and later
                                    ' comparisons use the new Top and Left.
                                    triangle27_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece returns to triangle27_2's
                                    ' spot and the handler ends, so no window opens and the
                                    ' counter stays unchanged.
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    Exit Sub ' on revient à la position de départ
                                End If

                            End If


                        End If

                    End If
                Next ctrl
            Next b
        Next a

        ' Side neighbour for the right-hand snap: a placed even-suffix piece exactly 30 px to the
        ' right of the snapped position. Unlike the anchor search, exact equality is used here,
        ' with no ±10 tolerance.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls ' "ctrl2" prend successivement toutes les valeurs des controls situés dans la panel1

                        If ctrl2.Name = triangle2 Then ' "ctrl2" prend successivement toutes les valeurs des noms des controls situés dans la panel1. Si on trouve le control qui porte le nom de triangle7_6 par exemple, on entre dans le IF.
                            If ctrl2.Enabled = False Then ' Si ce control est disabled
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" ' On appelle le nom du triangle à gauche du triangle7_6 et on stocke cette valeur dans couleur1 (exemple "coul7_6g")
                                couleur_triangle() ' On entre dans ce programme pour connaitre le nom de la couleur correspondante
                                If triangle27_3.Left + 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then ' Si le scotch est placé sur le même Top et le même left que n'importe quel control enabled = false
                                    If couleur = 2 Or couleur = 4 Then ' "couleur" prend la valeur 2 si le nom de la couleur correspondante finit par "g" ou 4 si c'est "h"
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" ' On stocke la valeur du nom du control ("chiffre" prend la valeur "coul7_6g")
                                        chiffrage() ' On entre dans ce programme pour connaitre le chiffre du triangle
                                        ' chiffre3g, the neighbour's left-side number, is later
                                        ' paired with this piece's right number 5 in row 2.
                                        chiffre3g = chiffreg ' "chiffre3g" prend la valeur du nombre du triangle (par exemple 4 si le chiffre est un 4)
                                        trd1 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        ' Re-enabling undoes the Enabled = False set by the snap,
                                        ' so the returned piece is no longer counted as placed.
                                        triangle27_3.Enabled = True
                                        Exit Sub ' on revient à la position de départ
                                    End If


                                End If

                            End If


                        End If

                    Next ctrl2
                Next d
            Next c
        End If

        ' Lower neighbour for the right-hand snap: a placed even-suffix piece at the same Left and
        ' exactly 53 px lower. Its "h" colour must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls ' "ctrl3" prend successivement toutes les valeurs des controls situés dans la panel1

                        If ctrl3.Name = triangle3 Then ' "ctrl3" prend successivement toutes les valeurs des noms des controls situés dans la panel1. Si on trouve le control qui porte le nom de triangle7_6 par exemple, on entre dans le IF.
                            If ctrl3.Enabled = False Then ' Si ce control est disabled
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" ' On appelle le nom du triangle en bas du triangle7_6 et on stocke cette valeur dans couleur1 (exemple "coul7_6h")
                                couleur_triangle() ' On entre dans ce programme pour connaitre le nom de la couleur correspondante
                                If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then ' Si le scotch est placé sur le même Top et le même left que n'importe quel control enabled = false
                                    If couleur = 3 Or couleur = 4 Then ' "couleur" prend la valeur 3 si le nom de la couleur correspondante finit par "h" ou 4
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" ' On stocke la valeur du nom du control (chiffre prend la valeur coul7_6h)
                                        chiffrage() ' On entre dans ce programme pour connaitre le chiffre du triangle
                                        chiffre4h = chiffreh ' "chiffre4h" prend la valeur du nombre du triangle (par exemple 4 si le chiffre est un 4)
                                        ' trh1 only ever turns row 3 of the window on; the value
                                        ' itself travels in chiffre4h.
                                        trh1 = 1
                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        triangle27_3.Enabled = True
                                        Exit Sub ' on revient à la position de départ

                                    End If


                                End If

                            End If


                        End If

                    Next ctrl3
                Next g
            Next f
        End If

        ' Occupancy check over the odd suffixes 1, 3 and 5. If another placed piece already sits
        ' at exactly this Top and Left, the drop is undone. The check runs whether or not a snap
        ' happened.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls ' "ctrl4" prend successivement toutes les valeurs des controls situés dans la panel1

                    If ctrl4.Name = triangle4 Then ' "ctrl4" prend successivement toutes les valeurs des noms des controls situés dans la panel1. Si on trouve le control qui porte le nom de triangle7_6 par exemple, on entre dans le IF.
                        If ctrl4.Enabled = False Then ' Si ce control est disabled
                            ' The name test leaves out triangle27_3 itself. It has an odd suffix
                            ' and, once disabled by a snap, it would otherwise match its own
                            ' position.
                            If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then ' Si le scotch est placé sur le même Top et le même left qu'un autre triangle enabled = false
                                ' Leaving this way also skips the window and the counter, even if
                                ' trd1 or trh1 were already set.
                                triangle27_3.Enabled = True
                                triangle27_3.Top = triangle27_2.Top
                                triangle27_3.Left = triangle27_2.Left
                                triangle27_3.Enabled = True
                                Exit Sub ' On sort du programme car la place est déjà occupée
                            End If
                        End If

                    End If

                Next ctrl4
            Next i
        Next h

        ' Only a right-hand snap reaches this window. A new calculseul instance is created for
        ' each successful drop, and valide and Timer2 are set before the labels are filled.
        If trg1 = 1 Then

            Dim calcul27d As New calculseul
            ' Show is modeless, so the handler keeps running and fills the labels after the window
            ' is already visible.
            calcul27d.Show()

            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's right-side number chiffre2d with this piece's left number
            ' 7. operation picks the sign: 1 adds in a fixed order, 2 and 4 put the larger value
            ' first, and 3 picks the order at random.
            If operation = 1 Then
                ' The number reaches Text through Visual Basic's implicit conversion, so 3 is
                ' shown as "3".
                calcul27d.chiffre1.Text = (chiffre2d)
                calcul27d.chiffre2.Text = (chiffre1g)
                calcul27d.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Example: chiffre2d = 3 against chiffre1g = 7 fails 3 > 7, so the row reads 7 -
                ' 3. With equal values the Else branch is taken, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul27d.chiffre1.Text = (chiffre2d)
                    calcul27d.chiffre2.Text = (chiffre1g)
                Else
                    calcul27d.chiffre1.Text = (chiffre1g)
                    calcul27d.chiffre2.Text = (chiffre2d)
                End If
                calcul27d.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int leaves 1 or 2 with equal odds, which decides which
                ' operand is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul27d.chiffre1.Text = (chiffre2d)
                    calcul27d.chiffre2.Text = (chiffre1g)
                Else
                    calcul27d.chiffre1.Text = (chiffre1g)
                    calcul27d.chiffre2.Text = (chiffre2d)

                End If
                calcul27d.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction, so operands 2 and 6
                ' are written as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calcul27d.chiffre1.Text = (chiffre2d)
                    calcul27d.chiffre2.Text = (chiffre1g)
                Else
                    calcul27d.chiffre1.Text = (chiffre1g)
                    calcul27d.chiffre2.Text = (chiffre2d)
                End If
                calcul27d.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left number chiffre3g with this piece's right number 5.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul27d.chiffre3.Text = (chiffre3g)
                    calcul27d.chiffre4.Text = (chiffre1d)
                    calcul27d.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' Same larger-first rule as row 1, applied to chiffre3g and 5. For example, 9
                    ' and 5 give 9 - 5.
                    If chiffre3g > chiffre1d Then
                        calcul27d.chiffre3.Text = (chiffre3g)
                        calcul27d.chiffre4.Text = (chiffre1d)
                    Else
                        calcul27d.chiffre3.Text = (chiffre1d)
                        calcul27d.chiffre4.Text = (chiffre3g)
                    End If
                    calcul27d.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' A new random draw is made, so the order in row 2 does not depend on the one
                    ' chosen for row 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27d.chiffre3.Text = (chiffre3g)
                        calcul27d.chiffre4.Text = (chiffre1d)
                    Else
                        calcul27d.chiffre3.Text = (chiffre1d)
                        calcul27d.chiffre4.Text = (chiffre3g)
                    End If

                    calcul27d.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul27d.chiffre3.Text = (chiffre3g)
                        calcul27d.chiffre4.Text = (chiffre1d)
                    Else
                        calcul27d.chiffre3.Text = (chiffre1d)
                        calcul27d.chiffre4.Text = (chiffre3g)
                    End If
                    calcul27d.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's value chiffre4h with this piece's bottom number 4.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul27d.chiffre5.Text = (chiffre4h)
                    calcul27d.chiffre6.Text = (chiffre1b)
                    calcul27d.signe3.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre4h = 2 against 4 fails 2 > 4, so the row reads 4 - 2.
                    If chiffre4h > chiffre1b Then
                        calcul27d.chiffre5.Text = (chiffre4h)
                        calcul27d.chiffre6.Text = (chiffre1b)
                    Else
                        calcul27d.chiffre5.Text = (chiffre1b)
                        calcul27d.chiffre6.Text = (chiffre4h)

                    End If
                    calcul27d.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Same coin flip as in the rows above, drawn again for row 3.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27d.chiffre5.Text = (chiffre4h)
                        calcul27d.chiffre6.Text = (chiffre1b)
                    Else
                        calcul27d.chiffre5.Text = (chiffre1b)
                        calcul27d.chiffre6.Text = (chiffre4h)
                    End If
                    calcul27d.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul27d.chiffre5.Text = (chiffre4h)
                        calcul27d.chiffre6.Text = (chiffre1b)

                    Else
                        calcul27d.chiffre5.Text = (chiffre1b)
                        calcul27d.chiffre6.Text = (chiffre4h)

                    End If
                    calcul27d.signe3.Text = ":"

                End If
            End If

            ' A row with no matching neighbour gets "/" in both operands and in its result box,
            ' and that box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul27d.chiffre3.Text = "/"
                calcul27d.chiffre4.Text = "/"
                calcul27d.resultat2.Text = "/"
                calcul27d.resultat2.Enabled = False

            End If

            ' Same treatment for row 3 when no lower neighbour was recorded.
            If trh1 = 0 Then

                calcul27d.chiffre5.Text = "/"
                calcul27d.chiffre6.Text = "/"
                calcul27d.resultat3.Text = "/"
                calcul27d.resultat3.Enabled = False
            End If

            ' With neither extra row present, the total box is marked and disabled too, leaving
            ' row 1 as the only answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul27d.total.Text = "/"
                calcul27d.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the operand labels of every filled row get nombrechiffre
            ' followed by " x". For example, 2 gives "2 x". Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul27d.m1.Text = (nombrechiffre) & " x"
                calcul27d.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul27d.m3.Text = (nombrechiffre) & " x"
                    calcul27d.m4.Text = (nombrechiffre) & " x"

                End If

                If trh1 = 1 Then
                    calcul27d.m5.Text = (nombrechiffre) & " x"
                    calcul27d.m6.Text = (nombrechiffre) & " x"

                End If
            End If
        End If

        ' Second placement attempt, made only when no right-hand snap happened. The piece goes 30
        ' px to the left of an anchor, and the anchor's "g" colour must be 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' Same anchor filter as in the first attempt: only disabled pieces
                            ' above socle1's top by more than one triangle1_1 height count.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: with an anchor at Left 200 and Top 120, a piece dropped
                                ' at Left 165 and Top 128 gives 165 - 170 = -5 and 8. Both are
                                ' within ±10, so the piece snaps to Left 170 and Top 120.
                                If triangle27_3.Top - ctrl.Top <= 10 And triangle27_3.Top - ctrl.Top >= -10 And triangle27_3.Left - (ctrl.Left - 30) <= 10 And triangle27_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's left-side number. It is paired
                                        ' with this piece's right number 5 in row 1.
                                        chiffre2g = chiffreg

                                        triangle27_3.Top = ctrl.Top
                                        triangle27_3.Left = ctrl.Left - 30
                                        triangle27_3.Enabled = False
                                        trg2 = 1

                                        ' gauche is written only on this path within this handler
                                        ' and is not reset at the start of it.
                                        gauche = 1
                                    Else

                                        ' A colour clash here sends the piece back before any of
                                        ' its neighbours is examined.
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If


                    Next
                Next
            Next

            ' Neighbour on the far side: a placed piece exactly 30 px further left whose "d"
            ' colour must be 1 or 4. Its right number chiffre3d faces this piece's left number 7.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact match only: the neighbour's Left must be the snapped
                                    ' Left minus 30, and its Top must be equal.
                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If


                            End If


                        Next
                    Next

                Next

            End If


            ' Lower neighbour for the left-hand snap. It uses the same 53 px offset and "h" colour
            ' rule as the first attempt and writes the same chiffre4h field.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    ' For example, a snapped Top of 120 needs a neighbour at Top
                                    ' 173 with the same Left.
                                    If triangle27_3.Top + 53 = ctrl3.Top And triangle27_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If

                                End If


                            End If

                        Next
                    Next

                Next

            End If

            ' Same occupancy check as after the first attempt, repeated because this path reaches
            ' its own window separately.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                ' A match here also undoes the snap made earlier on this path,
                                ' since Enabled goes back to True.
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then
                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' Window for the left-hand placement. Compared with the right-hand case, rows 1 and 2
            ' swap which side of this piece is used: 5 appears in row 1 and 7 in row 2.
            If trg2 = 1 Then

                Dim calcul27g As New calculseul
                calcul27g.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul27g.chiffre1.Text = (chiffre2g)
                    calcul27g.chiffre2.Text = (chiffre1d)
                    calcul27g.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2g = 8 against chiffre1d = 5 passes 8 > 5, so the row reads
                    ' 8 - 5.
                    If chiffre2g > chiffre1d Then
                        calcul27g.chiffre1.Text = (chiffre2g)
                        calcul27g.chiffre2.Text = (chiffre1d)
                    Else
                        calcul27g.chiffre1.Text = (chiffre1d)
                        calcul27g.chiffre2.Text = (chiffre2g)
                    End If
                    calcul27g.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Coin flip between chiffre2g and 5 for the multiplication order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27g.chiffre1.Text = (chiffre2g)
                        calcul27g.chiffre2.Text = (chiffre1d)
                    Else
                        calcul27g.chiffre1.Text = (chiffre1d)
                        calcul27g.chiffre2.Text = (chiffre2g)
                    End If
                    calcul27g.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul27g.chiffre1.Text = (chiffre2g)
                        calcul27g.chiffre2.Text = (chiffre1d)
                    Else
                        calcul27g.chiffre1.Text = (chiffre1d)
                        calcul27g.chiffre2.Text = (chiffre2g)
                    End If
                    calcul27g.signe1.Text = ":"
                End If
                ' Row 2 pairs the far neighbour's right number chiffre3d with this piece's left
                ' number 7.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul27g.chiffre3.Text = (chiffre3d)
                        calcul27g.chiffre4.Text = (chiffre1g)
                        calcul27g.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' Example: chiffre3d = 4 against 7 fails 4 > 7, so the row reads 7 - 4.
                        If chiffre3d > chiffre1g Then
                            calcul27g.chiffre3.Text = (chiffre3d)
                            calcul27g.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27g.chiffre3.Text = (chiffre1g)
                            calcul27g.chiffre4.Text = (chiffre3d)
                        End If
                        calcul27g.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul27g.chiffre3.Text = (chiffre3d)
                            calcul27g.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27g.chiffre3.Text = (chiffre1g)
                            calcul27g.chiffre4.Text = (chiffre3d)
                        End If

                        calcul27g.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul27g.chiffre3.Text = (chiffre3d)
                            calcul27g.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27g.chiffre3.Text = (chiffre1g)
                            calcul27g.chiffre4.Text = (chiffre3d)


                        End If
                        calcul27g.signe2.Text = ":"

                    End If
                End If

                ' Row 3 works as in the right-hand window: chiffre4h against this piece's bottom
                ' number 4.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul27g.chiffre5.Text = (chiffre4h)
                        calcul27g.chiffre6.Text = (chiffre1b)
                        calcul27g.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul27g.chiffre5.Text = (chiffre4h)
                            calcul27g.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27g.chiffre5.Text = (chiffre1b)
                            calcul27g.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27g.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul27g.chiffre5.Text = (chiffre4h)
                            calcul27g.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27g.chiffre5.Text = (chiffre1b)
                            calcul27g.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27g.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul27g.chiffre5.Text = (chiffre4h)
                            calcul27g.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27g.chiffre5.Text = (chiffre1b)
                            calcul27g.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27g.signe3.Text = ":"

                    End If
                End If


                ' Rows for neighbours that were not found are filled with "/" and their result
                ' boxes disabled, as in the right-hand window.
                If trd2 = 0 Then
                    calcul27g.chiffre3.Text = "/"
                    calcul27g.chiffre4.Text = "/"
                    calcul27g.resultat2.Text = "/"
                    calcul27g.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calcul27g.chiffre5.Text = "/"
                    calcul27g.chiffre6.Text = "/"
                    calcul27g.resultat3.Text = "/"
                    calcul27g.resultat3.Enabled = False
                End If

                ' The total is closed only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul27g.total.Text = "/"
                    calcul27g.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule: rows 1 always get it, and rows 2
                ' and 3 only when their neighbour exists.
                If chiffremultiple = 1 Then
                    calcul27g.m1.Text = (nombrechiffre) & " x"
                    calcul27g.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul27g.m3.Text = (nombrechiffre) & " x"
                        calcul27g.m4.Text = (nombrechiffre) & " x"

                    End If

                    If trh2 = 1 Then
                        calcul27g.m5.Text = (nombrechiffre) & " x"
                        calcul27g.m6.Text = (nombrechiffre) & " x"

                    End If

                End If


            End If

        End If
        ' Third placement attempt, made only when neither side snap happened. The piece is placed
        ' directly above an anchor, 53 px higher at the same Left, and the anchor's "h" colour
        ' must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor filter by socle1's height as in the other two attempts.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()
                                ' The test keeps Top - anchor.Top + 53 and the Left difference
                                ' within ±10. Example: with an anchor at Top 300, a piece dropped
                                ' at Top 240 gives 240 - 300 + 53 = -7, so it snaps to Top 247.
                                If triangle27_3.Top - ctrl.Top + 53 <= 10 And triangle27_3.Top - ctrl.Top + 53 >= -10 And triangle27_3.Left - ctrl.Left <= 10 And triangle27_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        ' chiffre2h, the anchor's value, is paired with this
                                        ' piece's bottom number 4 in row 1.
                                        chiffre2h = chiffreh

                                        triangle27_3.Top = ctrl.Top - 53
                                        triangle27_3.Left = ctrl.Left
                                        ' Disabling here, together with trg3, marks the piece as
                                        ' placed for the occupancy check below.
                                        triangle27_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle27_3.Top = triangle27_2.Top
                                        triangle27_3.Left = triangle27_2.Left
                                        ' Unlike the later rejections, this one does not set
                                        ' Enabled back to True.
                                        Exit Sub
                                    End If  'fin du "if couleur" (5)

                                End If 'fin du "if ctrl" (4)

                            End If

                        End If

                    Next

                Next

            Next

            ' Left neighbour of the stacked piece: a placed piece exactly 30 px to the left with
            ' "d" colour 1 or 4, which gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle27_3.Left - 30 = ctrl2.Left And triangle27_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour of the stacked piece: a placed piece exactly 30 px to the right with
            ' "g" colour 2 or 4. This search sets trd3 as well, so either side neighbour enables
            ' row 2.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()


                                    ' Exact match only, as with the other neighbour searches: the
                                    ' snapped Left plus 30 and the same Top.
                                    If triangle27_3.Left + 30 = ctrl3.Left And triangle27_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle27_3.Top = triangle27_2.Top
                                            triangle27_3.Left = triangle27_2.Left
                                            triangle27_3.Enabled = True
                                            Exit Sub


                                        End If


                                    End If

                                End If


                            End If

                        Next

                    Next

                Next

            End If


            ' Occupancy check for the stacked placement, with the same exclusion of triangle27_3's
            ' own name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_3.Top = ctrl4.Top And triangle27_3.Left = ctrl4.Left And ctrl4.Name <> "triangle27_3" Then

                                    triangle27_3.Enabled = True
                                    triangle27_3.Top = triangle27_2.Top
                                    triangle27_3.Left = triangle27_2.Left
                                    triangle27_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Window for the stacked placement. Row 1 is chiffre2h against 4, row 2 is chiffre3d
            ' against this piece's left number 7, and row 3 depends on trh3.
            If trg3 = 1 Then

                Dim calcul27h As New calculseul
                calcul27h.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul27h.chiffre1.Text = (chiffre2h)
                    calcul27h.chiffre2.Text = (chiffre1b)
                    calcul27h.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2h = 6 against 4 passes 6 > 4, so the row reads 6 - 4.
                    If chiffre2h > chiffre1b Then
                        calcul27h.chiffre1.Text = (chiffre2h)
                        calcul27h.chiffre2.Text = (chiffre1b)
                    Else
                        calcul27h.chiffre1.Text = (chiffre1b)
                        calcul27h.chiffre2.Text = (chiffre2h)
                    End If
                    calcul27h.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Coin flip between the anchor's value and 4.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27h.chiffre1.Text = (chiffre2h)
                        calcul27h.chiffre2.Text = (chiffre1b)
                    Else
                        calcul27h.chiffre1.Text = (chiffre1b)
                        calcul27h.chiffre2.Text = (chiffre2h)
                    End If
                    calcul27h.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul27h.chiffre1.Text = (chiffre2h)
                        calcul27h.chiffre2.Text = (chiffre1b)
                    Else
                        calcul27h.chiffre1.Text = (chiffre1b)
                        calcul27h.chiffre2.Text = (chiffre2h)
                    End If
                    calcul27h.signe1.Text = ":"
                End If

                ' Row 2 is filled whenever trd3 is 1, whichever side neighbour set it.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul27h.chiffre3.Text = (chiffre3d)
                        calcul27h.chiffre4.Text = (chiffre1g)
                        calcul27h.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' Larger-first ordering between chiffre3d and 7.
                        If chiffre3d > chiffre1g Then
                            calcul27h.chiffre3.Text = (chiffre3d)
                            calcul27h.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27h.chiffre3.Text = (chiffre1g)
                            calcul27h.chiffre4.Text = (chiffre3d)
                        End If
                        calcul27h.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul27h.chiffre3.Text = (chiffre3d)
                            calcul27h.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27h.chiffre3.Text = (chiffre1g)
                            calcul27h.chiffre4.Text = (chiffre3d)
                        End If
                        calcul27h.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul27h.chiffre3.Text = (chiffre3d)
                            calcul27h.chiffre4.Text = (chiffre1g)
                        Else
                            calcul27h.chiffre3.Text = (chiffre1g)
                            calcul27h.chiffre4.Text = (chiffre3d)

                        End If
                        calcul27h.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is filled only if trh3 is 1. This handler resets trh3 to 0 at the start.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul27h.chiffre5.Text = (chiffre4h)
                        calcul27h.chiffre6.Text = (chiffre1b)
                        calcul27h.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul27h.chiffre5.Text = (chiffre4h)
                            calcul27h.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27h.chiffre5.Text = (chiffre1b)
                            calcul27h.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27h.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul27h.chiffre5.Text = (chiffre4h)
                            calcul27h.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27h.chiffre5.Text = (chiffre1b)
                            calcul27h.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27h.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul27h.chiffre5.Text = (chiffre4h)
                            calcul27h.chiffre6.Text = (chiffre1b)
                        Else
                            calcul27h.chiffre5.Text = (chiffre1b)
                            calcul27h.chiffre6.Text = (chiffre4h)
                        End If
                        calcul27h.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are closed with "/" and disabled result boxes, as in the other two
                ' windows.
                If trd3 = 0 Then
                    calcul27h.chiffre3.Text = "/"
                    calcul27h.chiffre4.Text = "/"
                    calcul27h.resultat2.Text = "/"
                    calcul27h.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calcul27h.chiffre5.Text = "/"
                    calcul27h.chiffre6.Text = "/"
                    calcul27h.resultat3.Text = "/"
                    calcul27h.resultat3.Enabled = False
                End If

                ' Both extra rows missing closes the total as well.
                If trd3 = 0 And trh3 = 0 Then
                    calcul27h.total.Text = "/"
                    calcul27h.total.Enabled = False

                End If
                ' Multiplier prefixes follow which rows are filled, as in the other windows.
                If chiffremultiple = 1 Then
                    calcul27h.m1.Text = (nombrechiffre) & " x"
                    calcul27h.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul27h.m3.Text = (nombrechiffre) & " x"
                        calcul27h.m4.Text = (nombrechiffre) & " x"

                    End If

                    If trh3 = 1 Then
                        calcul27h.m5.Text = (nombrechiffre) & " x"
                        calcul27h.m6.Text = (nombrechiffre) & " x"

                    End If

                End If
            End If
        End If

        ' Any of the three snaps counts as one more placed piece. The label is refreshed from the
        ' form-level total compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If

        ' No snap at all: the piece goes back to triangle27_2's position. Enabled is left alone,
        ' because every path that disabled the piece also set one of the trg flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle27_3.Top = triangle27_2.Top
            triangle27_3.Left = triangle27_2.Left

        End If
    End Sub
End Class
