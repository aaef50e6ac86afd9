' Handles the release of one draggable triangle piece on a board panel. A right click swaps it for
' a sibling control. A left release tries to snap it beside an already placed piece, then builds
' an arithmetic exercise from the numbers on the edges that touch. Placement is tried in a fixed
' order (right of a placed piece, then left of one, then below one), and only the first direction
' that snaps is used. Each step shares class fields with couleur_triangle and chiffrage: a key is
' written to couleur1 or chiffre before the call, and couleur or chiffred, chiffreg, chiffreb are
' read after it. A rejected colour, an occupied spot or no match sends the piece back to
' triangle45_1's position, and any successful snap raises the counter shown in compteur.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release over triangle45_2. The body is a single pass with early Exit Sub
    ''' returns, so a rejection partway through keeps whatever fields earlier steps of the same pass
    ''' already wrote.
    ''' </summary>
    Private Sub triangle45_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_2.MouseUpEvent
        ' A right click swaps this piece for the triangle45_3 control. The handler leaves here, so
        ' the placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle45_2.Visible = False
            triangle45_3.Visible = True
            triangle45_3.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears the drag flag. A button code other than 1 or 2 skips this line but
        ' still goes through all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' All nine flags are cleared on every release. In each triplet (1 for the right placement,
        ' 2 for the left, 3 for below), the g flag marks the snap itself and the d and h flags
        ' mark whether the second and third exercise rows found a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's own three edges. Each is paired in the exercise with the
        ' number read from the neighbour edge it touches, e.g. chiffre1g with chiffre2d from the
        ' piece on its left after a right-side snap.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2

        ' Walks the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, 183 names
        ' in all. For each name it scans every control in Panel1, so a name with no matching
        ' control simply finds nothing.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The dropped piece must
                        ' also be higher than socle1's top minus one piece height; a drop at or
                        ' below that line never snaps in any direction and ends back at
                        ' triangle45_1's position.
                        If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. The d suffix is used here
                            ' because the piece will sit 30 to the right of ctrl, facing that
                            ' side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 has to be written just before this call, and couleur is
                            ' read right after it, which ties the colour test to the current ctrl
                            ' rather than to an earlier one.
                            couleur_triangle()
                            ' A ±10 box around the slot 30 to the right of ctrl. With ctrl at Left
                            ' 200, Top 100, a drop at Left 237, Top 95 gives differences 7 and -5,
                            ' so the piece snaps to Left 230, Top 100. A drop at Left 241 gives 11
                            ' and is ignored.
                            If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left + 30) <= 10 And triangle45_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 1 and 4 accept a neighbour on this side. Any other
                                ' code at a matching spot sends the piece home and ends the
                                ' handler, so the left and below placements are never tried.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage receives the same key as couleur1. chiffred is
                                    ' copied into chiffre2d straight away, because later chiffrage
                                    ' calls in this handler overwrite it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle45_2.Top = ctrl.Top
                                    triangle45_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loops below
                                    ' therefore see it as a placed control too, which is why the
                                    ' overlap check has to exclude it by name.
                                    triangle45_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' triangle45_1's current position serves as the home spot for
                                    ' every rejection in this handler.
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '  triangle4gauchebas

        If trg1 = 1 Then
            ' Runs only after a right-side snap. It looks for a placed piece exactly one step of
            ' 30 further right on the same row, with no tolerance, since this piece now sits on
            ' the grid.
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The g key read just above is that neighbour's side facing this
                                ' piece, and ctrl2.Left must equal this piece's Left + 30 exactly.
                                If triangle45_2.Left + 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 are accepted for g keys, mirroring the 1-or-4
                                    ' rule for d keys. A mismatch re-enables the piece, undoing
                                    ' the Enabled = False set by the snap, before sending it home.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second exercise row, where it is
                                        ' paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' droite bas

        If trg1 = 1 Then

            ' Looks for a placed piece straight above, at the same Left and with a Top 53 lower,
            ' 53 being the vertical grid step. Its b key accepts any code from 1 to 4.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b is also written by the left placement further
                                        ' down. Here it goes into the third row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even-suffix names _2, _4 and _6: if a placed one sits exactly on this
        ' spot, the drop is undone. It runs even when no snap happened, so an exact position match
        ' on an unsnapped drop also sends the piece home early.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test matters because this piece is itself an even-suffix
                            ' name and is disabled after a snap. Without the test, the piece would
                            ' always collide with itself.
                            If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                triangle45_2.Enabled = True
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                triangle45_2.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next


        ' conditions pour faire apparaitre le calcul
        ' situation 1 : si on gauche bas , droite bas et haut bas sont completées alors compteur augmente et calcul apparait
        ' situation 2: si on ne gauche ,droite ,haut sont completées et seulement une case de gauche ,idem droite ,idem haut compteur augmente et le calcul apparait
        ' st 3 : si une ligne remplit et le reste est occupé ; si gauche occupé et droite et haut libres ;compteur augmente et le calcul idem
        ' si droite occupée mais gauche et haut libres  compteur augmente et calcul apparait; idem haut idem gauche
        'st 4 si tous libres et qu' un triangle apparait alors pas de compteur d'incrémenté ni calcul .
        'si tous ok on arrete et on revient au popup question


        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful right placement. The
            ' reference is local and is dropped when the handler returns.
            Dim calc1 As New calculseul

            calc1.Show()

            ' operation sets the sign used for all three rows. Code 1 adds in the given order;
            ' codes 2 and 4 subtract or divide with the larger number first; code 3 multiplies in
            ' a random order. For example, with operation 2, chiffre2d 3 and chiffre1g 2, the row
            ' shows 3 - 2, while chiffre2d 1 gives 2 - 1.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. A Rnd of 0.7 gives 2.4, so mul is 2 and this piece's own number is shown
                ' first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = ":"

            End If

            ' The second row is filled only if the neighbour one step to the right was found;
            ' otherwise it is blanked with "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Randomize is called again before each draw, so the operand order is drawn
                    ' separately for each row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the number from the piece above with this piece's own chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4b
                    calc1.chiffre6.Text = chiffre1h
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If

                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If

                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If

                    calc1.signe3.Text = ":"

                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its answer box, and the
            ' box is disabled, leaving only rows backed by a found neighbour editable.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False

            End If

            ' When only the first row exists, the total box is blanked and disabled too. With at
            ' least one extra row, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False

            End If

            ' With chiffremultiple at 1, each filled row shows nombrechiffre followed by " x"
            ' before both operands; nombrechiffre 3, for example, shows "3 x". m1 and m2 are
            ' always set, because the first row always exists in this branch.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre.ToString + " x"
                calc1.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre.ToString + " x"
                    calc1.m4.Text = nombrechiffre.ToString + " x"

                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre.ToString + " x"
                    calc1.m6.Text = nombrechiffre.ToString + " x"

                End If

            End If



        End If

        ' The left placement is tried only when the right placement did not snap. It mirrors the
        ' right placement with g and d swapped and the slot at ctrl.Left - 30.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same ±10 box, now around the slot 30 to the left of ctrl.
                                ' The g key is read because that side of ctrl faces the dropped
                                ' piece.
                                If triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10 And triangle45_2.Left - (ctrl.Left - 30) <= 10 And triangle45_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 2 or 4 are needed to snap. As in the right placement,
                                    ' a mismatch inside the box returns the piece home and skips
                                    ' the below placement.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_2.Top = ctrl.Top
                                        triangle45_2.Left = ctrl.Left - 30
                                        triangle45_2.Enabled = False
                                        trg2 = 1
                                        ' Only this left placement sets gauche, and the field is
                                        ' not read anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' Looks one step further left on the same row, where ctrl2.Left must equal Left -
                ' 30. That piece's d key must carry code 1 or 4, and its number lands in
                ' chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' gaucheBAS
            If trg2 = 1 Then

                ' The same exact above-neighbour test as in the right placement, writing the
                ' shared chiffre4b and setting trh2.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle45_2.Top - 53 = ctrl3.Top And triangle45_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' haut bas
            For h = 1 To 61 Step 1
                ' The same overlap test as after the right placement. It runs whether or not the
                ' left snap happened.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The calc2 rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h: each time, the neighbour's number with this piece's own
            ' edge that touches it.
            If trg2 = 1 Then

                Dim calc2 As New calculseul

                calc2.Show()




                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same 1-or-2 draw as for calc1. A mul of 1 puts the neighbour's number
                    ' first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = ":"
                End If


                ' The second row exists only when the piece one step to the left was found, so
                ' trd2 gates both its filling here and its blanking below.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If


                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = ":"

                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If


                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = ":"

                    End If

                End If
                ' Unused rows are blanked and disabled as for calc1. The total closes only when
                ' both extra rows are missing.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre.ToString + " x"
                    calc2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre.ToString + " x"
                        calc2.m4.Text = nombrechiffre.ToString + " x"

                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre.ToString + " x"
                        calc2.m6.Text = nombrechiffre.ToString + " x"

                    End If

                End If

            End If

        End If

        ' The below placement is tried only when neither side snapped. Each candidate is tested
        ' against the slot 53 under it.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' With ctrl at Top 100, Left 200, a drop at Top 160, Left 195
                                ' gives 160 - 100 - 53 = 7 and -5, both within ±10, so the piece
                                ' snaps to Top 153, Left 200.
                                If triangle45_2.Top - ctrl.Top - 53 <= 10 And triangle45_2.Top - ctrl.Top - 53 >= -10 And triangle45_2.Left - ctrl.Left <= 10 And triangle45_2.Left - ctrl.Left >= -10 Then

                                    ' The b key of the piece above accepts any code from 1 to 4.
                                    ' Only a code outside that range at a matching spot sends the
                                    ' piece home.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_2.Top = ctrl.Top + 53
                                        triangle45_2.Left = ctrl.Left
                                        triangle45_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                'droite
                For c = 1 To 61 Step 1
                    ' In this placement, the d key is read from the piece one step to the left, so
                    ' here trd3 marks that left neighbour and chiffre3d holds its number.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'gauche
            If trg3 = 1 Then
                ' Looks one step to the right, where ctrl3.Left must equal Left + 30, reading that
                ' piece's g key with codes 2 or 4. The result goes to chiffre4g, and trh3 records
                ' the find.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle45_2.Left + 30 = ctrl3.Left And triangle45_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_2.Top = triangle45_1.Top
                                            triangle45_2.Left = triangle45_1.Left
                                            triangle45_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'haut bas
            For h = 1 To 61 Step 1
                ' The same overlap test again. It runs even if the below snap failed, matching the
                ' two earlier placements.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2" Then
                                    triangle45_2.Enabled = True
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The calc3 rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d, following the same operation rules as the other two forms.
            If trg3 = 1 Then
                Dim calc3 As New calculseul

                calc3.Show()

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If


                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = ":"

                    End If

                End If
                ' Blanking follows the same pattern as calc1 and calc2, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre.ToString + " x"
                    calc3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre.ToString + " x"
                        calc3.m4.Text = nombrechiffre.ToString + " x"

                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre.ToString + " x"
                        calc3.m6.Text = nombrechiffre.ToString + " x"

                    End If

                End If

            End If


        End If
        ' No placement snapped, which includes drops below the socle line or away from every
        ' placed piece, so the piece returns to triangle45_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_2.Top = triangle45_1.Top
            triangle45_2.Left = triangle45_1.Left


        End If

        ' The counter rises once per successful placement, whichever direction snapped, and
        ' compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub
End Class
