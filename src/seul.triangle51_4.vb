' Lets a player drop one triangular piece onto a board of already placed pieces, and turns each
' edge it shares with a neighbour into an arithmetic exercise. On mouse-up the handler finds
' placed (disabled) pieces in Panel1 by building their control names. It snaps this piece beside
' or below the first close one, then checks the pieces on its other sides at exact offsets of 30
' pixels across and 53 pixels down. Each touching edge is accepted or refused by a colour code
' read after couleur_triangle runs, and its number is read after chiffrage runs; both calls are
' steered by names written into shared fields just before. A successful drop opens a calculseul
' window filled according to the operation field and raises the piece counter, while a refused or
' unmatched drop sends the piece back to triangle51_1's spot.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of piece triangle51_4. Right button swaps in triangle51_5. Every other
    ''' mouse-up then tries to snap the piece next to a placed piece: first to the right of one,
    ''' then to the left of one, then below one. Each touching edge must carry an accepted colour.
    ''' On success the practice window opens with one exercise per touching edge and the counter
    ''' goes up.
    ''' </summary>
    Private Sub triangle51_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_4.MouseUpEvent
        ' A new calculseul window is created only when a drop succeeds, so each accepted drop
        ' opens its own window.
        Dim essai As calculseul
        ' Button 2 is the right button. The piece is swapped for triangle51_5, and the rest of this
        ' handler does not run on triangle51_4.
        If e.button = 2 Then
            triangle51_4.Visible = False
            triangle51_5.Visible = True
            ' BringToFront keeps triangle51_5 drawn above the other pieces in the panel once it is
            ' shown.
            triangle51_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then

            ' Only a left-button release clears _mouseDown; any other button except the right one
            ' still goes through the snapping below without clearing it.
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they are cleared on every drop; a 1 left over
        ' from an earlier drop would otherwise fill an exercise row or raise the counter. trgN
        ' marks the neighbour the piece snapped to in attempt N, and trdN and trhN mark the extra
        ' neighbours found on its other sides.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' calcul si droit
        chiffre1g = 5
        ' Together with chiffre1g set just above, these are this piece's own edge numbers (g = 5,
        ' d = 1, h = 4); every exercise pairs one of them with the number on the neighbour's
        ' touching edge.
        chiffre1d = 1
        chiffre1h = 4

        ' Right-snap attempt: every name triangleA_B with A from 1 to 61 and B in 1, 3, 5 is built
        ' and matched against Panel1's controls, so only odd-suffix pieces can be snap targets,
        ' and a disabled control counts as already placed.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' The drop must also sit higher than socle1's top by at least one piece
                        ' height (triangle1_1.Height); a drop lower than that matches no attempt
                        ' and is sent back to triangle51_1's spot at the end.
                        If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix, so for triangle12_3
                            ' this gives coul12_3d, the 'd' edge name of that piece, which is the
                            ' side facing a piece set 30 pixels to its right; a length of 12
                            ' covers any suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is written before couleur_triangle runs and couleur is
                            ' tested after it, so this order must be kept.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' neighbour at the same height. Example: a neighbour at Left 200, Top
                            ' 100 and a drop at Left 236, Top 95 give differences 6 and -5, both
                            ' inside, so the piece snaps to Left 230, Top 100.
                            If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left + 30) <= 10 And triangle51_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 let a neighbour's 'd' edge touch this
                                ' piece; any other code refuses the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same edge name through chiffre, and
                                    ' for a 'd' edge its number is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact spot, which the later
                                    ' exact-offset checks rely on; the loops keep running, so any
                                    ' later neighbour in range is tested against this new spot and
                                    ' overwrites chiffre2d if it also passes.
                                    triangle51_4.Top = ctrl.Top
                                    triangle51_4.Left = ctrl.Left + 30

                                    ' Disabling marks this piece as placed, the same sign the
                                    ' loops use to recognise other placed pieces.
                                    triangle51_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused colour sends the piece back to triangle51_1's
                                    ' position and ends the handler, so no window opens and the
                                    ' counter does not change.
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'calcul si d     droit libre 
        If trg1 = 1 Then
            ' With the piece snapped, look for a placed piece exactly 30 pixels to its right at
            ' the same Top; the test is exact, so only a piece lined up at that offset counts.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a piece on the right, the touching edge is its 'g' side, for
                                ' example coul12_3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle51_4.Left + 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted on a 'g' edge; any other
                                    ' code refuses the whole drop even though the first neighbour
                                    ' matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' For a 'g' edge the number is read from chiffreg;
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' exercise.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so here it is
                                        ' re-enabled as well as moved back, leaving it free to be
                                        ' dragged again.
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left

                                        triangle51_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
        End If
        ' Next, look for a placed piece directly above, 53 pixels higher at the same Left; its 'b'
        ' edge is the one tested.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Above means a Top smaller by exactly 53 at an equal Left; for
                                ' example, this piece at Top 153 matches a placed piece at Top
                                ' 100.
                                If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 are accepted on a 'b' edge; chiffre4b,
                                    ' taken from chiffreb, is then paired with chiffre1h in the
                                    ' third exercise.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        ' A refusal again returns the piece to triangle51_1's
                                        ' spot, re-enables it and ends the handler.
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left


                                        triangle51_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check: even-suffix names (2, 4, 6) are scanned, and a placed piece at exactly
        ' this piece's Top and Left sends it back. It runs whether or not a neighbour matched, and
        ' because it comes before the window opens and ends the handler, an overlapping drop gives
        ' no exercise and no count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself, since
                            ' triangle51_4 has an even suffix and is disabled once it has snapped.
                            If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                triangle51_4.Enabled = True
                                triangle51_4.Top = triangle51_1.Top
                                triangle51_4.Left = triangle51_1.Left
                                triangle51_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' calcul
        If trg1 = 1 Then
            ' A fresh calculseul window is shown for this drop; Timer2 is started and valide shows
            ' 1 at the same moment.
            essai = New calculseul
            essai.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' si g et g
            If operation = 1 Then
                ' Operation 1 is addition: the neighbour's number comes first, then this piece's
                ' chiffre1g (5), so chiffre2d = 7 reads 7 + 5.
                essai.chiffre1.Text = chiffre2d
                essai.chiffre2.Text = chiffre1g
                essai.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Subtraction puts the larger number first so the difference is not negative:
                ' chiffre2d = 3 against 5 gives 5 - 3; on a tie chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    essai.chiffre1.Text = chiffre2d
                    essai.chiffre2.Text = chiffre1g
                Else
                    essai.chiffre1.Text = chiffre1g
                    essai.chiffre2.Text = chiffre2d

                End If
                essai.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is below 1, so Int(2 * Rnd() + 1) is 1 or 2 with equal odds, and it only
                ' decides which factor is shown first; Randomize with no argument reseeds from the
                ' system timer on each call.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    essai.chiffre1.Text = chiffre2d
                    essai.chiffre2.Text = chiffre1g
                Else
                    essai.chiffre1.Text = chiffre1g
                    essai.chiffre2.Text = chiffre2d
                End If
                essai.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its numbers by the same rule as subtraction, so 5 against 10
                ' gives 10 : 5.
                If chiffre2d > chiffre1g Then
                    essai.chiffre1.Text = chiffre2d
                    essai.chiffre2.Text = chiffre1g
                Else
                    essai.chiffre1.Text = chiffre1g
                    essai.chiffre2.Text = chiffre2d
                End If
                essai.signe1.Text = ":"
            End If
            ' calcul
            'chiffre1d 
            If trd1 = 1 Then
                ' The second row exists only when a right-hand neighbour was found; it pairs that
                ' neighbour's chiffre3g with this piece's chiffre1d (1) under the same ordering
                ' rules.
                If operation = 1 Then
                    essai.chiffre3.Text = chiffre3g
                    essai.chiffre4.Text = chiffre1d
                    essai.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        essai.chiffre3.Text = chiffre3g
                        essai.chiffre4.Text = chiffre1d
                    Else
                        essai.chiffre3.Text = chiffre1d
                        essai.chiffre4.Text = chiffre3g
                    End If
                    essai.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        essai.chiffre3.Text = chiffre3g
                        essai.chiffre4.Text = chiffre1d
                    Else
                        essai.chiffre3.Text = chiffre1d
                        essai.chiffre4.Text = chiffre3g
                    End If
                    essai.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        essai.chiffre3.Text = chiffre3g
                        essai.chiffre4.Text = chiffre1d
                    Else
                        essai.chiffre3.Text = chiffre1d
                        essai.chiffre4.Text = chiffre3g
                    End If
                    essai.signe2.Text = ":"

                End If
            End If
            'chiffre1h
            If trh1 = 1 Then
                ' The third row pairs the upper neighbour's chiffre4b with this piece's chiffre1h
                ' (4).
                If operation = 1 Then
                    essai.chiffre5.Text = chiffre4b
                    essai.chiffre6.Text = chiffre1h
                    essai.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        essai.chiffre5.Text = chiffre4b
                        essai.chiffre6.Text = chiffre1h
                    Else

                        essai.chiffre5.Text = chiffre1h
                        essai.chiffre6.Text = chiffre4b

                    End If
                    essai.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        essai.chiffre5.Text = chiffre4b
                        essai.chiffre6.Text = chiffre1h

                    Else
                        essai.chiffre5.Text = chiffre1h
                        essai.chiffre6.Text = chiffre4b
                    End If
                    essai.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        essai.chiffre5.Text = chiffre4b
                        essai.chiffre6.Text = chiffre1h
                    Else
                        essai.chiffre5.Text = chiffre1h
                        essai.chiffre6.Text = chiffre4b
                    End If
                    essai.signe3.Text = ":"

                End If
                'avant panneau de saisie cache res et op
            End If
            ' A row with no neighbour shows '/' in both number fields and in its answer box, and
            ' the answer box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                essai.chiffre3.Text = "/"
                essai.chiffre4.Text = "/"
                essai.resultat2.Text = "/"
                essai.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                essai.chiffre5.Text = "/"
                essai.chiffre6.Text = "/"
                essai.resultat3.Text = "/"
                essai.resultat3.Enabled = False
            End If
            ' When only the first row is used, the total box is also set to '/' and disabled; with
            ' at least one extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                essai.total.Text = "/"
                essai.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each number label in use gets nombrechiffre followed by '
            ' x'; m3 to m6 are set only for rows that have a neighbour.
            If chiffremultiple = 1 Then
                essai.m1.Text = nombrechiffre & " x"
                essai.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    essai.m3.Text = nombrechiffre & " x"
                    essai.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    essai.m5.Text = nombrechiffre & " x"
                    essai.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Left-snap attempt, tried only when the right snap found nothing: the piece goes 30
        ' pixels left of a placed neighbour, and that neighbour's 'g' edge, with codes 1 to 4, is
        ' the one tested.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, now around ctrl.Left - 30: a neighbour at
                                ' Left 200, Top 100 and a drop at Left 165, Top 108 give
                                ' differences -5 and 8, so the piece snaps to Left 170, Top 100.
                                If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left - 30) <= 10 And triangle51_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_4.Top = ctrl.Top
                                        triangle51_4.Left = ctrl.Left - 30

                                        triangle51_4.Enabled = False
                                        ' trg2 marks this attempt as taken, and gauche is set to 1
                                        ' only on this left snap.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul si d     droit libre 
            If trg2 = 1 Then
                ' The other side is now the left: a placed piece exactly 30 pixels to the left
                ' must show code 3 or 4 on its 'd' edge, which fills chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Exact test: ctrl2.Left must equal this Left minus 30, and
                                    ' the Tops must be equal.
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left

                                            triangle51_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' The check above works as after the right snap: 53 pixels up, 'b' edge, codes 1 or 4,
            ' filling chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left


                                            triangle51_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The same overlap check as after the right snap, applied at the new spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' calcul
            If trg2 = 1 Then
                ' Rows for a left snap: the snapped neighbour's chiffre2g is paired with chiffre1d
                ' (1), the left neighbour's chiffre3d with chiffre1g (5), and the upper one's
                ' chiffre4b with chiffre1h (4).
                essai = New calculseul
                essai.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' si g et g
                If operation = 1 Then
                    essai.chiffre1.Text = chiffre2g
                    essai.chiffre2.Text = chiffre1d
                    essai.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction and division again put the larger number first, so chiffre2g = 0
                    ' against 1 gives 1 - 0.
                    If chiffre2g > chiffre1d Then
                        essai.chiffre1.Text = chiffre2g
                        essai.chiffre2.Text = chiffre1d
                    Else
                        essai.chiffre1.Text = chiffre1d
                        essai.chiffre2.Text = chiffre2g

                    End If
                    essai.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        essai.chiffre1.Text = chiffre2g
                        essai.chiffre2.Text = chiffre1d
                    Else
                        essai.chiffre1.Text = chiffre1d
                        essai.chiffre2.Text = chiffre2g
                    End If
                    essai.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        essai.chiffre1.Text = chiffre2g
                        essai.chiffre2.Text = chiffre1d
                    Else
                        essai.chiffre1.Text = chiffre1d
                        essai.chiffre2.Text = chiffre2g
                    End If
                    essai.signe1.Text = ":"
                End If
                ' calcul
                'chiffre1d 
                If trd2 = 1 Then
                    ' Second row: the left neighbour's chiffre3d against this piece's chiffre1g
                    ' (5); chiffre3d = 8 with operation 2 gives 8 - 5.
                    If operation = 1 Then
                        essai.chiffre3.Text = chiffre3d
                        essai.chiffre4.Text = chiffre1g
                        essai.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = ":"

                    End If
                End If
                'chiffre1h
                If trh2 = 1 Then
                    ' Third row: the upper neighbour's chiffre4b against chiffre1h (4).
                    If operation = 1 Then
                        essai.chiffre5.Text = chiffre4b
                        essai.chiffre6.Text = chiffre1h
                        essai.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            essai.chiffre5.Text = chiffre4b
                            essai.chiffre6.Text = chiffre1h
                        Else

                            essai.chiffre5.Text = chiffre1h
                            essai.chiffre6.Text = chiffre4b

                        End If
                        essai.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            essai.chiffre5.Text = chiffre4b
                            essai.chiffre6.Text = chiffre1h

                        Else
                            essai.chiffre5.Text = chiffre1h
                            essai.chiffre6.Text = chiffre4b

                        End If
                        essai.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            essai.chiffre5.Text = chiffre4b
                            essai.chiffre6.Text = chiffre1h
                        Else
                            essai.chiffre5.Text = chiffre1h
                            essai.chiffre6.Text = chiffre4b
                        End If
                        essai.signe3.Text = ":"

                    End If
                    'avant panneau de saisie cache res et op
                End If
                ' Empty rows are blanked and locked as in the first attempt, this time following
                ' trd2 and trh2.
                If trd2 = 0 Then
                    essai.chiffre3.Text = "/"
                    essai.chiffre4.Text = "/"
                    essai.resultat2.Text = "/"
                    essai.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    essai.chiffre5.Text = "/"
                    essai.chiffre6.Text = "/"
                    essai.resultat3.Text = "/"
                    essai.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    essai.total.Text = "/"
                    essai.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    essai.m1.Text = nombrechiffre & " x"
                    essai.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        essai.m3.Text = nombrechiffre & " x"
                        essai.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        essai.m5.Text = nombrechiffre & " x"
                        essai.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Below-snap attempt, tried only when neither side snap matched: the piece goes 53 pixels
        ' under a placed neighbour whose 'b' edge has code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 around the spot 53 pixels below the neighbour:
                                ' a neighbour at Left 200, Top 100 and a drop at Left 204, Top 160
                                ' give 160 - 100 - 53 = 7 and 4, so the piece snaps to Left 200,
                                ' Top 153.
                                If triangle51_4.Top - ctrl.Top - 53 <= 10 And triangle51_4.Top - ctrl.Top - 53 >= -10 And triangle51_4.Left - ctrl.Left <= 10 And triangle51_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_4.Top = ctrl.Top + 53
                                        triangle51_4.Left = ctrl.Left

                                        triangle51_4.Enabled = False
                                        ' The snapped neighbour's number goes to chiffre2b and is
                                        ' paired with chiffre1h in the first row.
                                        trg3 = 1

                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece under its neighbour, its sides are checked next: a piece exactly 30
            ' pixels to the left must show code 3 or 4 on its 'd' edge (chiffre3d, trd3).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Left side of the piece under the neighbour: an exact offset
                                    ' of 30 at the same Top.
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left

                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 30 pixels to the right must show a code from 1 to 4 on its 'g' edge;
            ' its number lands in chiffre4g with flag trh3, so in this attempt the third row holds
            ' a side neighbour rather than one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle51_4.Left + 30 = ctrl3.Left And triangle51_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left

                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The overlap check again, at the spot under the neighbour.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for a below snap: chiffre2b with chiffre1h (4), the left neighbour's chiffre3d
            ' with chiffre1g (5), and the right neighbour's chiffre4g with chiffre1d (1).
            If trg3 = 1 Then
                essai = New calculseul
                essai.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' si g et g
                If operation = 1 Then
                    essai.chiffre1.Text = chiffre2b
                    essai.chiffre2.Text = chiffre1h
                    essai.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' chiffre2b = 9 against 4 gives 9 - 4, while chiffre2b = 2 gives 4 - 2.
                    If chiffre2b > chiffre1h Then
                        essai.chiffre1.Text = chiffre2b
                        essai.chiffre2.Text = chiffre1h
                    Else
                        essai.chiffre1.Text = chiffre1h
                        essai.chiffre2.Text = chiffre2b

                    End If
                    essai.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        essai.chiffre1.Text = chiffre2b
                        essai.chiffre2.Text = chiffre1h
                    Else
                        essai.chiffre1.Text = chiffre1h
                        essai.chiffre2.Text = chiffre2b
                    End If
                    essai.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        essai.chiffre1.Text = chiffre2b
                        essai.chiffre2.Text = chiffre1h
                    Else
                        essai.chiffre1.Text = chiffre1h
                        essai.chiffre2.Text = chiffre2b
                    End If
                    essai.signe1.Text = ":"
                End If
                ' calcul
                'chiffre1d 
                If trd3 = 1 Then
                    ' chiffre3d = 2 with operation 4 gives 5 : 2, because chiffre1g is larger and
                    ' goes first.
                    If operation = 1 Then
                        essai.chiffre3.Text = chiffre3d
                        essai.chiffre4.Text = chiffre1g
                        essai.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            essai.chiffre3.Text = chiffre3d
                            essai.chiffre4.Text = chiffre1g
                        Else
                            essai.chiffre3.Text = chiffre1g
                            essai.chiffre4.Text = chiffre3d
                        End If
                        essai.signe2.Text = ":"

                    End If
                End If
                'chiffre1h
                If trh3 = 1 Then
                    ' Here the third row uses chiffre4g and chiffre1d, not chiffre4b and chiffre1h
                    ' as in the two side-snap attempts.
                    If operation = 1 Then
                        essai.chiffre5.Text = chiffre4g
                        essai.chiffre6.Text = chiffre1d
                        essai.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            essai.chiffre5.Text = chiffre4g
                            essai.chiffre6.Text = chiffre1d
                        Else

                            essai.chiffre5.Text = chiffre1d
                            essai.chiffre6.Text = chiffre4g

                        End If
                        essai.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            essai.chiffre5.Text = chiffre4g
                            essai.chiffre6.Text = chiffre1d

                        Else
                            essai.chiffre5.Text = chiffre1d
                            essai.chiffre6.Text = chiffre4g

                        End If
                        essai.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            essai.chiffre5.Text = chiffre4g
                            essai.chiffre6.Text = chiffre1d
                        Else
                            essai.chiffre5.Text = chiffre1d
                            essai.chiffre6.Text = chiffre4g
                        End If
                        essai.signe3.Text = ":"

                    End If
                    'avant panneau de saisie cache res et op
                End If
                ' Blanking of unused rows follows trd3 and trh3.
                If trd3 = 0 Then
                    essai.chiffre3.Text = "/"
                    essai.chiffre4.Text = "/"
                    essai.resultat2.Text = "/"
                    essai.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    essai.chiffre5.Text = "/"
                    essai.chiffre6.Text = "/"
                    essai.resultat3.Text = "/"
                    essai.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    essai.total.Text = "/"
                    essai.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    essai.m1.Text = nombrechiffre & " x"
                    essai.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        essai.m3.Text = nombrechiffre & " x"
                        essai.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        essai.m5.Text = nombrechiffre & " x"
                        essai.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, for instance because the drop was too low or far from every placed
        ' piece, so the piece returns to triangle51_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_4.Top = triangle51_1.Top
            triangle51_4.Left = triangle51_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, since each later attempt runs only when the
        ' earlier ones failed, so a successful drop raises compteurtriangle by exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
