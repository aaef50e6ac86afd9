' Handles the release of the draggable piece triangle11_2 on Panel1. It decides whether the piece
' was dropped against a triangle that is already placed, snaps it into place, and opens a
' calculseul form that holds up to three sums built from the numbers on the touching sides. Three
' placements are tried in turn, and each one runs only if the ones before it found no anchor: to
' the right of a placed piece, to its left, and 53 pixels below it. Each placement first finds its
' anchor within 10 pixels, then looks for exact neighbours on two more sides, and then undoes the
' drop if an even-numbered placed piece sits on the same spot. couleur_triangle and chiffrage are
' driven through the shared strings couleur1 and chiffre and read back through couleur and
' chiffred, chiffreg or chiffreb, so that string must be set before each call.
Imports quaderen.Module2
Imports quaderen.calculseul
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when the pointer or finger is released over triangle11_2. A button value of 2 swaps the
    ''' piece for triangle11_3 without testing any drop. Every other button value goes on to the
    ''' placement logic below.
    ''' </summary>
    Private Sub triangle11_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_2.MouseUpEvent 'quand j'enleve le doigt de l'ecran
        ' triangle11_3 replaces this piece on screen and is raised above the panel's other
        ' controls, and the handler stops before any flag is reset or any placement is checked.
        If (e.button = 2) Then
            triangle11_2.Visible = False
            triangle11_3.Visible = True
            triangle11_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; the placement logic below still runs for any other
        ' button value except 2.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine found-flags are cleared on every release. Tests such as trg1 = 0 or trd1 = 0
        ' later choose which placement is tried and which result rows are greyed out, so values
        ' left over from an earlier drop would select the wrong branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers, 5, 8 and 1. chiffre1g is paired with the anchor's number on a
        ' right-hand drop, chiffre1d on a left-hand drop, and chiffre1h on a drop below.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1


        ' The loops scan the names triangle1_1 to triangle61_5 with an odd second index, which
        ' gives 183 names. For each name the inner loop walks Panel1's controls to find the
        ' control with that name. Only placed controls, meaning disabled ones, can act as an
        ' anchor.
        For a = 1 To 61 'deduction triangle pose haut
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test only accepts a drop while the piece's Top is smaller
                        ' than socle1.Top minus one triangle1_1 height, so drops on or near socle1
                        ' never snap.
                        If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle3_5 gives the key "coul3_5d". A length of 12 is longer than
                            ' any suffix here, so the whole remainder is kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle takes no argument; it works from couleur1, and its
                            ' outcome is read from couleur just below.
                            couleur_triangle()
                            ' Right-hand anchor test: the piece must lie within 10 pixels of
                            ' ctrl.Top and of ctrl.Left + 30. Example: ctrl at Left 100, Top 200
                            ' and the piece at Left 135, Top 195 give differences of 5 and -5, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left + 30) <= 10 And triangle11_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Against a "d" key only colour codes 2 and 4 are accepted. Every
                                ' colour check in this handler accepts 4, and pairs 1 with "b", 2
                                ' with "d" and 3 with "g".
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must hold the same key before chiffrage runs. The
                                    ' number comes back in chiffred and is kept as chiffre2d for
                                    ' the first result row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact anchor offset, because the
                                    ' neighbour scans that follow use exact equality with no
                                    ' tolerance.
                                    triangle11_2.Top = ctrl.Top
                                    triangle11_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state every scan looks for in the other pieces.
                                    triangle11_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle11_1's
                                    ' position and ends the handler, so no result form is opened.
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor found, this scan looks for a placed odd-numbered piece whose Left is
        ' exactly the piece's Left + 30 and whose Top is the same.
        If trg1 = 1 Then
            For c = 1 To 61 'deduction triangle pose gauche
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is keyed with "g" and must carry colour 3 or 4.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle11_2.Left + 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                    ' A match stores chiffre3g for the second row. A mismatch
                                    ' re-enables the piece as well as moving it back, because the
                                    ' anchor step had already disabled it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Same exact check in the vertical direction: a placed piece whose Top equals the piece's
        ' Top minus 53, at the same Left, is keyed with "b".
        If trg1 = 1 Then
            For f = 1 To 61 'deduction triangle pose bas
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                    ' Colour 1 or 4 gives chiffre4b and trh1 for the third row.
                                    ' Any other colour frees the piece and returns it to
                                    ' triangle11_1's position.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        ' Re-enabling is needed on this path as well, since the
                                        ' piece was disabled when it snapped to its anchor.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over the even-numbered names, with second index 2, 4 or 6. A placed
        ' control at exactly the piece's position undoes the drop. The scan includes the name
        ' triangle11_2 itself, and the piece may now be disabled, so its own name is excluded.
        ' This guard runs whether or not an anchor was found.
        For h = 1 To 61 'deduction triangle pose haut
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                ' The piece is freed and returned to triangle11_1's spot, and the
                                ' handler ends before any result form or counter update.
                                triangle11_2.Enabled = True
                                triangle11_2.Top = triangle11_1.Top
                                triangle11_2.Left = triangle11_1.Left
                                triangle11_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The result form is built only after the anchor scan, both neighbour scans and the
        ' overlap guard have all let the drop through.
        If trg1 = 1 Then

            ' A new calculseul form is created for each successful drop. Show is modeless, so the
            ' labels are filled while the form is already on screen.
            Dim resultat As New calculseul

            resultat.Show() 'afficher l'ecran des resultats


            Timer2.Enabled = True 'demarre le chronometre
            ' valide's text is set to "1" only on a successful drop; rejected drops leave it as it
            ' was.
            valide.Text = "1"
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Row
            ' one pairs the anchor's chiffre2d with this piece's chiffre1g. Any other operation
            ' value leaves row one unfilled.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater is shown first. Example: chiffre2d = 3
                ' against chiffre1g = 5 shows 5 then 3.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, each about half the time, which
                ' decides the order of the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ":" uses the same greater-first order as "-".
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"

            End If
            ' Row two is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The order for "x" is drawn again for each row, so rows in one form can
                    ' differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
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
            ' Row three pairs the vertical neighbour's chiffre4b with chiffre1h and is filled only
            ' when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4b
                    resultat.chiffre6.Text = chiffre1h
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = ":"

                End If
            End If

            ' Each row without a neighbour shows "/" in its operands and answer, and its answer
            ' control is disabled.
            If trd1 = 0 Then 'si il n'ya pas de resultat alors griser
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False

            End If
            ' total is greyed out only when both extra rows are missing, that is, when the drop
            ' touched its anchor and nothing else.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If

            ' With chiffremultiple = 1, m1 and m2 get nombrechiffre followed by " x". m3 to m6 get
            ' the same text only for the rows that were filled.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre.ToString + " x"
                resultat.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre.ToString + " x"
                    resultat.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre.ToString + " x"
                    resultat.m6.Text = nombrechiffre.ToString + " x"
                End If


            End If

        End If
        ' Second placement, to the left of a placed piece. The same 183 names are scanned, but the
        ' target is ctrl.Left - 30, and the anchor is keyed with "g" and needs colour 3 or 4.
        If trg1 = 0 Then 'si cette ligne n'a pas ete remplie alors on essaie la suivante 
            For a = 1 To 61 'deduction triangle pose haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 108 give 165 - 170 = -5 and 108 - 100 = 8, both within 10,
                                ' so the piece snaps to Left 170, Top 100.
                                If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left - 30) <= 10 And triangle11_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's number goes to chiffre2g for row one, and
                                        ' gauche is set to 1 together with trg2.
                                        chiffre2g = chiffreg
                                        triangle11_2.Top = ctrl.Top
                                        triangle11_2.Left = ctrl.Left - 30
                                        triangle11_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        ' On a colour mismatch the piece is moved back and the
                                        ' handler ends, as in the right-hand case.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exact neighbour 30 pixels to the left: the neighbour's Left equals the piece's Left
            ' minus 30 at the same Top. It is keyed with "d" and needs colour 2 or 4, and it gives
            ' chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61 'deduction triangle pose gauche
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            ' A mismatch re-enables the piece, since the left-hand
                                            ' snap had disabled it.
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same vertical check as in the first placement, filling chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 'deduction triangle pose bas
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again for the left-hand placement. On a hit it undoes the
            ' snap and returns before the result form is created.
            For h = 1 To 61 'deduction triangle pose haut
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for the left-hand placement. The rows pair chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h, with the same sign and
            ' ordering rules as before.
            If trg2 = 1 Then

                Dim resultat2 As New calculseul

                resultat2.Show() 'afficher l'ecran des resultats

                Timer2.Enabled = True 'demarre le chronometre
                valide.Text = "1"
                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first order for "-", e.g. chiffre2g = 9 against chiffre1d = 8 shows
                    ' 9 then 8.
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = ":"

                End If
                ' Row two exists only if the left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"

                    End If
                End If
                ' Row three exists only if the vertical neighbour was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4b
                        resultat2.chiffre6.Text = chiffre1h
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = ":"

                    End If
                End If

                ' Rows with no neighbour are blanked with "/" and their answers disabled, exactly
                ' as in the first form.
                If trd2 = 0 Then 'si il n'ya pas de resultat alors griser
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False

                End If
                ' total is disabled only when the piece touched nothing but its anchor.
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If

                ' The multiplier text follows the same rule: m1 and m2 always get it, and the
                ' other pairs only when their row was filled.
                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre.ToString + " x"
                    resultat2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre.ToString + " x"
                        resultat2.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre.ToString + " x"
                        resultat2.m6.Text = nombrechiffre.ToString + " x"
                    End If


                End If

            End If


        End If
        ' Third placement, tried only when neither side placement found an anchor. The piece is
        ' expected 53 pixels below a placed piece at the same Left, within 10 pixels on each axis.
        If trg1 = 0 And trg2 = 0 Then 'si cette 2 ligne n'ont pas ete remplies alors on essaie la suivante 
            'ici j'essaie le tours des triangle row3

            For a = 1 To 61 'deduction triangle pose haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 40 and a drop at Top 158,
                                ' Left 44 give 158 - 100 - 53 = 5 and 44 - 40 = 4, so the piece
                                ' snaps to Top 153, Left 40.
                                If triangle11_2.Top - ctrl.Top - 53 <= 10 And triangle11_2.Top - ctrl.Top - 53 >= -10 And triangle11_2.Left - ctrl.Left <= 10 And triangle11_2.Left - ctrl.Left >= -10 Then
                                    ' The anchor is keyed with "b" and needs colour 1 or 4. Its
                                    ' number goes to chiffre2b for row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle11_2.Top = ctrl.Top + 53
                                        triangle11_2.Left = ctrl.Left
                                        triangle11_2.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exact neighbour 30 pixels to the left, keyed with "d" and needing colour 2 or 4. It
            ' fills chiffre3d and trd3, and chiffre3d is the same variable the left-hand placement
            ' uses.
            If trg3 = 1 Then
                For c = 1 To 61 'deduction triangle pose gauche
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            ' The piece was disabled by the snap below its anchor,
                                            ' so a mismatch re-enables it before moving it back.
                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Exact neighbour 30 pixels to the right, keyed with "g" and needing colour 3 or 4. It
            ' fills chiffre4g and trh3, so row three of this form comes from a side neighbour, not
            ' a vertical one.
            If trg3 = 1 Then
                For f = 1 To 61 'deduction triangle pose gauche
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle11_2.Left + 30 = ctrl3.Left And triangle11_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard for the placement below, with the same self-exclusion and undo as the
            ' other two guards.
            For h = 1 To 61 'deduction triangle pose haut
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for the placement below. The rows pair chiffre2b with chiffre1h,
            ' chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim resultat3 As New calculseul

                resultat3.Show() 'afficher l'ecran des resultats

                Timer2.Enabled = True 'demarre le chronometre
                valide.Text = "1"
                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2b
                    resultat3.chiffre2.Text = chiffre1h
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random factor order for "x", drawn separately for each row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = ":"

                End If
                ' Row two is filled only when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"

                    End If
                End If
                ' Row three is filled only when trh3 is set.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4g
                        resultat3.chiffre6.Text = chiffre1d
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked with "/" and their answers disabled.
                If trd3 = 0 Then 'si il n'ya pas de resultat alors griser
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False

                End If
                ' total is disabled only when neither side neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If

                ' Multiplier labels follow the same filled-row rule as in the other two forms.
                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre.ToString + " x"
                    resultat3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre.ToString + " x"
                        resultat3.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre.ToString + " x"
                        resultat3.m6.Text = nombrechiffre.ToString + " x"
                    End If


                End If

            End If
        End If
        ' When none of the three placements found an anchor, the piece goes back to triangle11_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_2.Top = triangle11_1.Top
            triangle11_2.Left = triangle11_1.Left
        End If
        ' The flags are reset on each release, and each later placement runs only while the
        ' earlier flags are 0, so at most one of trg1, trg2 and trg3 is 1. compteurtriangle
        ' therefore rises by exactly one per successful drop, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'compteur qui nous dit combien chacun a fait de triangles
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub


End Class
