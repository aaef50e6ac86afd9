' Handles the mouse release on the piece triangle11_1 inside Panel1. It tries to snap the piece
' against a piece that is already placed (disabled), accepts or rejects the drop from the colour
' code read for the touching edge, and, if accepted, opens a new calculseul form listing up to
' three operand pairs. Three attachment positions are tried in a fixed order, each only when the
' earlier ones snapped nothing: 30 pixels right of a placed piece, 30 pixels left of one, then 53
' pixels above one. After a snap, exact-offset neighbours can add a second and a third pair, and
' an overlap scan undoes the drop if another placed piece already sits on the same spot.
' Everything passes through shared fields (the trg/trd/trh flags, the chiffre values, couleur,
' operation), and every rejection sends the piece back to triangle11_2's position and leaves the
' handler.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drives the whole drop in this order: reset the flags, try the three attachment cases by
    ''' priority, then either count the drop or send the piece back. Inside each case the order is
    ''' snap search, extra neighbours, overlap scan, then the form. Every rejection path ends with
    ''' Exit Sub, so the counter update at the bottom is reached only by a drop that survived all of
    ''' its checks.
    ''' </summary>
    Private Sub triangle11_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_1.MouseUpEvent


        ' Right button (2) hides this piece and shows its companion triangle11_2 in front. The
        ' handler leaves here, so the snap checks below do not run.
        If e.button = 2 Then
            triangle11_1.Visible = False
            triangle11_2.Visible = True
            triangle11_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears _mouseDown. Any other value that is not the right button
        ' still runs all the snap checks below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are cleared on every release, so a snap found on an earlier drop
        ' cannot make this drop open a form or bump the counter. The digit picks the attachment
        ' case (1, 2 or 3). trg records that the main snap happened, and trd and trh record that
        ' an extra neighbour was found beside or below the piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own operands are fixed. In every case the value 1 is paired with the
        ' neighbour found on the piece's left side, 8 with the one on its right side, and 5 with
        ' the one directly below it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 5

        ' Candidate names are built as triangleN_M, with N from 1 to 61 and M in 2, 4 and 6,
        ' giving 183 names. For each name the whole of Panel1.Controls is scanned, and names with
        ' no matching control simply match nothing. Only even-suffixed pieces are snap targets;
        ' the odd suffixes 1, 3 and 5 are used only by the overlap scan.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls '                        On recupere la couleur du triangle
                    If ctrl.Name = triangle Then
                        ' A candidate must already be placed, which means disabled, the state this
                        ' handler gives triangle11_1 after a snap. Its top must also lie more than
                        ' one piece height (triangle1_1.Height) above socle1's top. Pieces lower
                        ' than that are never snapped against in this search.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives the key coul7_4d. A length of 12 is more than the
                            ' longest tail, 61_6. couleur1 must be set before couleur_triangle is
                            ' called, because couleur is tested right after that call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 pixels, either way, of the
                            ' candidate's top and of a point 30 pixels right of the candidate's
                            ' left. Example: candidate at Left 200, Top 100 and piece dropped at
                            ' Left 236, Top 94 gives 236 - 230 = 6 and 94 - 100 = -6. Both are in
                            ' range, so the piece snaps to Left 230, Top 100.
                            If (triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10) And (triangle11_1.Left - (ctrl.Left + 30) <= 10 And triangle11_1.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 accepts a piece on this side. Any other
                                ' value for a candidate inside the snap window rejects the whole
                                ' drop, not just this candidate.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is given the same key as couleur1 and chiffrage is
                                    ' called; chiffred is read straight after. That value becomes
                                    ' the left-side operand of the first row, paired later with
                                    ' this piece's 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap aligns the piece exactly, and the neighbour and
                                    ' overlap checks that follow rely on this because they compare
                                    ' positions with = rather than with a tolerance. The loops are
                                    ' not left after a snap, so any remaining candidates are
                                    ' compared against the snapped position.
                                    triangle11_1.Top = ctrl.Top
                                    triangle11_1.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' searches require of other pieces. That is why the overlap
                                    ' scan has to skip triangle11_1 by name.
                                    triangle11_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch puts the piece back on triangle11_2's
                                    ' position and ends the drop, with no form opened and no
                                    ' change to the counter.
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '=======================================================================================CHIFFRE 2========================================================================================================================

        If trg1 = 1 Then
            ' A second neighbour is looked for exactly 30 pixels to the right at the same top. Its
            ' g key must give couleur 3 or 4 to fill the second row; any other colour cancels the
            ' drop even though the main snap succeeded.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works here only because the snap above moved the
                                ' piece onto the same pixel positions as the placed pieces.
                                If triangle11_1.Left + 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 alone decides whether the form's second row is
                                        ' filled with chiffre3g and 8, or blanked with "/".
                                        trd1 = 1

                                    Else

                                        ' Rejection here also re-enables the piece, undoing the
                                        ' disable set at the snap, so it is not treated as placed
                                        ' and can be moved again.
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '=======================================================================================CHIFFRE 3========================================================================================================================

        If trg1 = 1 Then
            ' A third neighbour is looked for exactly 53 pixels below, at the same left. It is
            ' read through its h key, and couleur 2 or 4 fills the third row; any other colour
            ' cancels the drop.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' For example, with the piece at Top 100 and Left 230, only a
                                ' placed piece at exactly Top 153 and Left 230 counts.
                                If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        ' chiffre4h is the value paired later with this piece's 5
                                        ' in the third row.
                                        trh1 = 1

                                    Else

                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over the odd-suffixed names (suffixes 1, 3 and 5 for each N up to 61). If
        ' any other placed piece sits at exactly the piece's position, the drop is undone. The
        ' scan runs even when nothing snapped, and it then compares against the raw drop position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString


                For Each ctrl4 In Panel1.Controls '                        On recupere la couleur du triangle
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from matching itself, since it has an
                            ' odd suffix and was disabled by the snap.
                            If (triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle11_1" Then

                                ' Re-enabling before returning to triangle11_2's position undoes
                                ' the placed state set by the snap.
                                triangle11_1.Enabled = True
                                triangle11_1.Top = triangle11_2.Top
                                triangle11_1.Left = triangle11_2.Left
                                triangle11_1.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next

        '=======================================================================================CHIFFRE 4========================================================================================================================

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for every accepted drop in this case.
            ' Show returns at once, so the labels are filled after the form is already on screen.
            Dim calcul1 As New calculseul

            calcul1.Show()

            ' operation sets the sign and ordering for every row: 1 keeps the found order, 2 and 4
            ' put the larger value first, and 3 chooses the order at random. Example with
            ' chiffre2d = 3 and this piece's 1: operation 2 shows 3 - 1, and operation 4 shows 3 :
            ' 1. Any other operation value writes nothing to the row.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d.ToString
                calcul1.chiffre2.Text = chiffre1g.ToString
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Putting the larger value first keeps the difference from going below zero. On a
                ' tie the else branch runs, which shows the same number twice.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d.ToString
                    calcul1.chiffre2.Text = chiffre1g.ToString
                Else
                    calcul1.chiffre1.Text = chiffre1g.ToString
                    calcul1.chiffre2.Text = chiffre2d.ToString
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 with equal chance. This decides which operand is shown first. Randomize
                ' with no argument reseeds from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d.ToString
                    calcul1.chiffre2.Text = chiffre1g.ToString
                Else
                    calcul1.chiffre1.Text = chiffre1g.ToString
                    calcul1.chiffre2.Text = chiffre2d.ToString
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Same larger-first ordering as for subtraction. For example, 3 and 1 show as 3 :
                ' 1, never 1 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d.ToString
                    calcul1.chiffre2.Text = chiffre1g.ToString
                Else
                    calcul1.chiffre1.Text = chiffre1g.ToString
                    calcul1.chiffre2.Text = chiffre2d.ToString
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-side neighbour's value with this piece's 8, using the same
            ' operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g.ToString
                    calcul1.chiffre4.Text = chiffre1d.ToString
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g.ToString
                        calcul1.chiffre4.Text = chiffre1d.ToString
                    Else
                        calcul1.chiffre3.Text = chiffre1d.ToString
                        calcul1.chiffre4.Text = chiffre3g.ToString
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g.ToString
                        calcul1.chiffre4.Text = chiffre1d.ToString
                    Else
                        calcul1.chiffre3.Text = chiffre1d.ToString
                        calcul1.chiffre4.Text = chiffre3g.ToString
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g.ToString
                        calcul1.chiffre4.Text = chiffre1d.ToString
                    Else
                        calcul1.chiffre3.Text = chiffre1d.ToString
                        calcul1.chiffre4.Text = chiffre3g.ToString
                    End If
                    calcul1.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the value from the piece below with this piece's 5.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h.ToString
                    calcul1.chiffre6.Text = chiffre1b.ToString
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h.ToString
                        calcul1.chiffre6.Text = chiffre1b.ToString
                    Else
                        calcul1.chiffre5.Text = chiffre1b.ToString
                        calcul1.chiffre6.Text = chiffre4h.ToString
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h.ToString
                        calcul1.chiffre6.Text = chiffre1b.ToString
                    Else
                        calcul1.chiffre5.Text = chiffre1b.ToString
                        calcul1.chiffre6.Text = chiffre4h.ToString
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h.ToString
                        calcul1.chiffre6.Text = chiffre1b.ToString
                    Else
                        calcul1.chiffre5.Text = chiffre1b.ToString
                        calcul1.chiffre6.Text = chiffre4h.ToString
                    End If
                    calcul1.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows "/" and its answer box is disabled, so only pairs that
            ' were found can be answered.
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
            ' When both extra rows are missing, the total box is blanked and disabled too, leaving
            ' the first row as the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the prefix nombrechiffre
            ' followed by " x". For example, nombrechiffre = 2 gives "2 x". Rows 2 and 3 get the
            ' prefix only if their neighbour was found, so rows showing "/" stay unprefixed.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre.ToString + " x"
                calcul1.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre.ToString + " x"
                    calcul1.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre.ToString + " x"
                    calcul1.m6.Text = nombrechiffre.ToString + " x"
                End If
            End If

        End If

        ' Second attachment case, tried only when case 1 snapped nothing. Here the piece lands 30
        ' pixels to the left of a placed piece, whose g key must give couleur 3 or 4.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The window is centred on ctrl.Left - 30. For example, a
                                ' candidate at Left 200 with the piece at Left 165 gives 165 - 170
                                ' = -5, which is accepted, so the piece lands at Left 170 at the
                                ' candidate's top.
                                If (triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10) And (triangle11_1.Left - (ctrl.Left - 30) <= 10 And triangle11_1.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is the first-row operand for this case, paired
                                        ' later with this piece's 8.
                                        chiffre2g = chiffreg
                                        triangle11_1.Top = ctrl.Top
                                        triangle11_1.Left = ctrl.Left - 30
                                        triangle11_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not cleared at
                                        ' the start of this handler.
                                        gauche = 1
                                    Else

                                        ' Same rejection as in case 1: back to triangle11_2's
                                        ' position, no form and no count.
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'verification qu'il y a un triangle2 valide

            If trg2 = 1 Then

                ' The second neighbour for this case lies exactly 30 pixels to the left. Its d key
                ' must give couleur 1 or 4, and its value goes into chiffre3d for row 2, paired
                ' with this piece's 1.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls '                        On recupere la couleur du triangle
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si il y a un triangle2 valide et que terminer

            If trg2 = 1 Then

                ' The neighbour exactly 53 pixels below is checked as in case 1, writing chiffre4h
                ' and setting trh2 for row 3.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls '                        On recupere la couleur du triangle
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap scan as in case 1, now run against the case-2 position or, if nothing
            ' snapped, against the raw drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle11_1" Then

                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '=======================================================================================CHIFFRE 4========================================================================================================================

            If trg2 = 1 Then

                ' The form for case 2 pairs chiffre2g with 8 in row 1, chiffre3d with 1 in row 2
                ' and chiffre4h with 5 in row 3, with each extra row depending on its flag.
                Dim calcul2 As New calculseul

                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g.ToString
                    calcul2.chiffre2.Text = chiffre1d.ToString
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g.ToString
                        calcul2.chiffre2.Text = chiffre1d.ToString
                    Else
                        calcul2.chiffre1.Text = chiffre1d.ToString
                        calcul2.chiffre2.Text = chiffre2g.ToString
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g.ToString
                        calcul2.chiffre2.Text = chiffre1d.ToString
                    Else
                        calcul2.chiffre1.Text = chiffre1d.ToString
                        calcul2.chiffre2.Text = chiffre2g.ToString
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g.ToString
                        calcul2.chiffre2.Text = chiffre1d.ToString
                    Else
                        calcul2.chiffre1.Text = chiffre1d.ToString
                        calcul2.chiffre2.Text = chiffre2g.ToString
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 here takes the left-side neighbour's chiffre3d, paired with this piece's
                ' 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d.ToString
                        calcul2.chiffre4.Text = chiffre1g.ToString
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d.ToString
                            calcul2.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul2.chiffre3.Text = chiffre1g.ToString
                            calcul2.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d.ToString
                            calcul2.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul2.chiffre3.Text = chiffre1g.ToString
                            calcul2.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d.ToString
                            calcul2.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul2.chiffre3.Text = chiffre1g.ToString
                            calcul2.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul2.signe2.Text = ":"
                    End If

                End If

                ' Row 3 is filled exactly as in case 1, from the piece below and this piece's 5.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h.ToString
                        calcul2.chiffre6.Text = chiffre1b.ToString
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h.ToString
                            calcul2.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul2.chiffre5.Text = chiffre1b.ToString
                            calcul2.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h.ToString
                            calcul2.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul2.chiffre5.Text = chiffre1b.ToString
                            calcul2.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h.ToString
                            calcul2.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul2.chiffre5.Text = chiffre1b.ToString
                            calcul2.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul2.signe3.Text = ":"
                    End If

                End If

                ' Blanking rules as in case 1, driven by trd2 and trh2.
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


                ' Prefix rules as in case 1, with rows 2 and 3 gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre.ToString + " x"
                    calcul2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre.ToString + " x"
                        calcul2.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre.ToString + " x"
                        calcul2.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If

            End If

        End If

        ' Third attachment case, tried only when neither side snap happened: the piece goes 53
        ' pixels above a placed piece whose h key gives couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The test measures the distance from ctrl.Top - 53. For example,
                                ' a candidate at Top 300 with the piece dropped at Top 250 gives
                                ' 250 - 300 + 53 = 3, which is accepted, so the piece is placed at
                                ' Top 247 at the candidate's left.
                                If (triangle11_1.Top - ctrl.Top + 53 <= 10 And triangle11_1.Top - ctrl.Top + 53 >= -10) And (triangle11_1.Left - ctrl.Left <= 10 And triangle11_1.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h is the first-row operand here, paired later
                                        ' with this piece's 5.
                                        chiffre2h = chiffreh
                                        triangle11_1.Top = ctrl.Top - 53
                                        triangle11_1.Left = ctrl.Left
                                        triangle11_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'verification qu'il y a un triangle2 valide

            If trg3 = 1 Then

                ' The neighbour exactly 30 pixels to the left is checked through its d key
                ' (couleur 1 or 4). Its value goes into chiffre3d and trd3 is set.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls '                        On recupere la couleur du triangle
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour exactly 30 pixels to the right is also checked, and it needs couleur 3
            ' or 4. A wrong colour cancels the drop as in the other checks.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls '                        On recupere la couleur du triangle
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle11_1.Left + 30 = ctrl3.Left And triangle11_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap scan, now against the case-3 position or the raw drop position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls '                        On recupere la couleur du triangle
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle11_1" Then

                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '=======================================================================================CHIFFRE 4========================================================================================================================

            If trg3 = 1 Then

                ' The form for case 3 pairs chiffre2h with 5 in row 1 and chiffre3d with 1 in row
                ' 2, filled only when trd3 is 1.
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h.ToString
                    calcul3.chiffre2.Text = chiffre1b.ToString
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h.ToString
                        calcul3.chiffre2.Text = chiffre1b.ToString
                    Else
                        calcul3.chiffre1.Text = chiffre1b.ToString
                        calcul3.chiffre2.Text = chiffre2h.ToString
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h.ToString
                        calcul3.chiffre2.Text = chiffre1b.ToString
                    Else
                        calcul3.chiffre1.Text = chiffre1b.ToString
                        calcul3.chiffre2.Text = chiffre2h.ToString
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h.ToString
                        calcul3.chiffre2.Text = chiffre1b.ToString
                    Else
                        calcul3.chiffre1.Text = chiffre1b.ToString
                        calcul3.chiffre2.Text = chiffre2h.ToString
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' The second row uses the left-side value chiffre3d with this piece's 1, under the
                ' same operation rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d.ToString
                        calcul3.chiffre4.Text = chiffre1g.ToString
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d.ToString
                            calcul3.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul3.chiffre3.Text = chiffre1g.ToString
                            calcul3.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d.ToString
                            calcul3.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul3.chiffre3.Text = chiffre1g.ToString
                            calcul3.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d.ToString
                            calcul3.chiffre4.Text = chiffre1g.ToString
                        Else
                            calcul3.chiffre3.Text = chiffre1g.ToString
                            calcul3.chiffre4.Text = chiffre3d.ToString
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled from chiffre4h and 5 only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h.ToString
                        calcul3.chiffre6.Text = chiffre1b.ToString
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h.ToString
                            calcul3.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul3.chiffre5.Text = chiffre1b.ToString
                            calcul3.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h.ToString
                            calcul3.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul3.chiffre5.Text = chiffre1b.ToString
                            calcul3.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h.ToString
                            calcul3.chiffre6.Text = chiffre1b.ToString
                        Else
                            calcul3.chiffre5.Text = chiffre1b.ToString
                            calcul3.chiffre6.Text = chiffre4h.ToString
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules as in the earlier forms, driven by trd3 and trh3.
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

                ' Prefix rules as in the earlier forms, with rows 2 and 3 gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre.ToString + " x"
                    calcul3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre.ToString + " x"
                        calcul3.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre.ToString + " x"
                        calcul3.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If
            End If
        End If

        ' Counts accepted drops: one increment per release, whichever case snapped. It is never
        ' reached after a rejection, because each rejection leaves with Exit Sub. The integer goes
        ' into compteur.Text through Visual Basic's implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' When no case snapped, the piece is sent back to triangle11_2's position. It is not
        ' re-enabled here, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_1.Top = triangle11_2.Top
            triangle11_1.Left = triangle11_2.Left

        End If

    End Sub
End Class
