' Handles the mouse-up on the triangle13_3 piece of the seul form: it either swaps the piece for
' triangle13_4 or tries to lock it beside a piece already placed, then builds an arithmetic
' exercise from the pieces it touches. Three placement attempts run in turn, each only when the
' earlier ones found nothing: 30 pixels right of a placed piece, 30 pixels left of one, or 53
' pixels above one. Each attempt first snaps the piece and then looks for up to two more exact
' neighbours, and a wrong side code sends the piece back to triangle13_2's position. Neighbour
' data passes through shared fields, so the order must be kept: set couleur1, call
' couleur_triangle, then read couleur; set chiffre, call chiffrage, then read chiffreg, chiffred
' or chiffreh. A successful placement opens a new calculseul form with up to three operand rows,
' whose operator comes from operation, and adds one to the on-screen counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' A release with button 2 only swaps pieces. Any other button runs the placement logic on the
    ''' piece's current position.
    ''' </summary>
    Private Sub triangle13_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_3.MouseUpEvent
        ' Button 2 hides this piece and shows triangle13_4 in its place. The handler leaves here, so
        ' the placement checks below do not run on the hidden triangle13_3.
        If e.button = 2 Then
            triangle13_3.Visible = False
            triangle13_4.Visible = True
            triangle13_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button that is not 2 still
        ' runs the placement logic but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values from the previous
        ' release. Resetting them first is required, because later blocks run or are skipped
        ' depending on them, and a stale 1 would build a popup for a placement that did not
        ' happen.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' il y a 0 triangle en obs
        chiffre1g = 7
        ' These are fixed second operands for the popup rows: chiffre1g (7) is paired with a value
        ' read from a right-hand side, chiffre1d (4) with a left-hand side, and chiffre1b (9) with
        ' a bottom value.
        chiffre1d = 4
        chiffre1b = 9
        ' a runs 1..61 and b takes 2, 4 and 6, which gives candidate names triangle1_2 to
        ' triangle61_6. Each name is looked up by scanning every control in Panel1, and a name
        ' with no control simply matches nothing.
        For a = 1 To 61 Step +1
            For b = 2 To 6 Step +2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. Only placed pieces whose
                        ' Top lies above socle1.Top minus triangle1_1's height can anchor this
                        ' first placement.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 returns the
                            ' suffix after it, and a length of 12 just takes whatever is left. For
                            ' example, triangle12_4 gives "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called right after couleur1 is set, and couleur
                            ' is read straight after it. Reordering these lines would test the
                            ' colour of a different piece.
                            couleur_triangle()
                            ' The target point is 30 pixels right of the candidate, and the drop
                            ' must be within 10 pixels of it on both axes. Example: candidate at
                            ' Left 200, Top 80, and piece dropped at Left 236, Top 75; then
                            ' 236-230=6 and 75-80=-5, so it snaps to Left 230, Top 80.
                            If triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10 And triangle13_3.Left - (ctrl.Left + 30) <= 10 And triangle13_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted for the candidate's "d" side.
                                ' Any other code in range ends the handler at once, with no popup
                                ' and no counter change.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred right after the call. chiffre2d becomes the first
                                    ' operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle13_3.Top = ctrl.Top
                                    triangle13_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, using the same
                                    ' convention the scans rely on for other pieces. trg1 = 1 then
                                    ' enables the neighbour searches and the popup below.
                                    triangle13_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece returns to triangle13_2's position, so a rejected
                                    ' drop leaves it where triangle13_2 is.
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The snap set exact coordinates, so neighbours are found by exact equality. This looks
        ' for a placed piece exactly 30 pixels to the right whose "g" code is 1 or 4; its value
        ' becomes chiffre3g and opens row 2.
        If trg1 = 1 Then
            ' il y a 1 triangle en obs gauche
            For c = 1 To 61 Step +1
                For d = 2 To 6 Step +2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle13_3.Left + 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        ' Enabled is restored because the snap disabled the piece;
                                        ' without this the piece would stay marked as placed after
                                        ' being sent back.
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels below with an "h" code of 3 or 4. Its value
        ' becomes chiffre4h for row 3, and a wrong code undoes the placement in the same way.
        If trg1 = 1 Then
            ' il y a 1 triangle en haut
            For f = 1 To 61 Step +1
                For g = 2 To 6 Step +2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd suffixes 1, 3 and 5. It runs whether or not trg1 is set, and
        ' any placed piece at exactly the same Left and Top sends triangle13_3 back and re-enables
        ' it.
        For h = 1 To 61 Step +1
            For i = 1 To 5 Step +2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle13_3 has an odd suffix, so its own name comes up in this
                            ' scan. The name test keeps the piece from matching itself.
                            If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                triangle13_3.Enabled = True
                                triangle13_3.Top = triangle13_2.Top
                                triangle13_3.Left = triangle13_2.Left
                                triangle13_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The popup appears only when the first placement succeeded and no later check ended the
        ' handler early.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful placement. Its
            ' labels are filled after Show, and the rows left empty are marked "/" further down.
            Dim resultat01 As New calculseul
            resultat01.Show()
            ' Timer2 is started and valide is set to "1" on every successful placement, and the
            ' other two placement branches do the same.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the row operator. 1 gives "+" with the placed value first. 2 ("-")
            ' and 4 (":") put the larger value first. 3 ("x") picks the order at random.
            If operation = 1 Then
                resultat01.chiffre1.Text = chiffre2d
                resultat01.chiffre2.Text = chiffre1g
                resultat01.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal, the else branch puts chiffre1g first. Example:
                ' chiffre2d 3 and chiffre1g 7 gives 3 > 7 false, so the row reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    resultat01.chiffre1.Text = chiffre2d
                    resultat01.chiffre2.Text = chiffre1g
                Else
                    resultat01.chiffre1.Text = chiffre1g
                    resultat01.chiffre2.Text = chiffre2d
                End If
                resultat01.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0,1), so 2*Rnd()+1 lies
                ' in [1,3) and Int gives 1 or 2 with equal chance. A 1 keeps the placed value
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat01.chiffre1.Text = chiffre2d
                    resultat01.chiffre2.Text = chiffre1g
                Else
                    resultat01.chiffre1.Text = chiffre1g
                    resultat01.chiffre2.Text = chiffre2d
                End If
                resultat01.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resultat01.chiffre1.Text = chiffre2d
                    resultat01.chiffre2.Text = chiffre1g
                Else
                    resultat01.chiffre1.Text = chiffre1g
                    resultat01.chiffre2.Text = chiffre2d
                End If
                resultat01.signe1.Text = ":"
            End If
            ' Row 2 exists only if the right-hand neighbour was accepted. It pairs that
            ' neighbour's chiffre3g with chiffre1d (4) under the same operator rules as row 1.
            If trd1 = 1 Then
                ' il y a une 2éme ligne de calcul
                If operation = 1 Then
                    resultat01.chiffre3.Text = chiffre3g
                    resultat01.chiffre4.Text = chiffre1d
                    resultat01.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat01.chiffre3.Text = chiffre3g
                        resultat01.chiffre4.Text = chiffre1d
                    Else
                        resultat01.chiffre3.Text = chiffre1d
                        resultat01.chiffre4.Text = chiffre3g
                    End If
                    resultat01.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat01.chiffre3.Text = chiffre3g
                        resultat01.chiffre4.Text = chiffre1d
                    Else
                        resultat01.chiffre3.Text = chiffre1d
                        resultat01.chiffre4.Text = chiffre3g
                    End If
                    resultat01.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat01.chiffre3.Text = chiffre3g
                        resultat01.chiffre4.Text = chiffre1d
                    Else
                        resultat01.chiffre3.Text = chiffre1d
                        resultat01.chiffre4.Text = chiffre3g
                    End If
                    resultat01.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b (9) and follows the same
            ' ordering rules.
            If trh1 = 1 Then
                ' il y a une 3éme ligne de calcul
                If operation = 1 Then
                    resultat01.chiffre5.Text = chiffre4h
                    resultat01.chiffre6.Text = chiffre1b
                    resultat01.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat01.chiffre5.Text = chiffre4h
                        resultat01.chiffre6.Text = chiffre1b
                    Else
                        resultat01.chiffre5.Text = chiffre1b
                        resultat01.chiffre6.Text = chiffre4h
                    End If
                    resultat01.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat01.chiffre5.Text = chiffre4h
                        resultat01.chiffre6.Text = chiffre1b
                    Else
                        resultat01.chiffre5.Text = chiffre1b
                        resultat01.chiffre6.Text = chiffre4h
                    End If
                    resultat01.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat01.chiffre5.Text = chiffre4h
                        resultat01.chiffre6.Text = chiffre1b
                    Else
                        resultat01.chiffre5.Text = chiffre1b
                        resultat01.chiffre6.Text = chiffre4h
                    End If
                    resultat01.signe3.Text = ":"
                End If
            End If
            ' A missing row is filled with "/" and its answer box is disabled, so only rows built
            ' from real neighbours can be answered.
            If trd1 = 0 Then
                resultat01.chiffre3.Text = "/"
                resultat01.chiffre4.Text = "/"
                resultat01.resultat2.Text = "/"
                resultat01.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat01.chiffre5.Text = "/"
                resultat01.chiffre6.Text = "/"
                resultat01.resultat3.Text = "/"
                resultat01.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. A single-row exercise
            ' therefore has no total, while two or three rows keep it.
            If trd1 = 0 And trh1 = 0 Then
                resultat01.total.Text = "/"
                resultat01.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label that exists gets nombrechiffre
            ' followed by " x". The labels for rows 2 and 3 are set only when those rows exist.
            If chiffremultiple = 1 Then
                resultat01.m1.Text = nombrechiffre & " x"
                resultat01.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat01.m3.Text = nombrechiffre & " x"
                    resultat01.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat01.m5.Text = nombrechiffre & " x"
                    resultat01.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' seuls - 1 triangle et en obs haut ou gauche
        If trg1 = 0 Then
            ' This second attempt runs only when the first anchored nothing. It reads the
            ' candidate's "g" side and snaps triangle13_3 so that it sits 30 pixels to the
            ' candidate's left.
            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is candidate.Left minus 30, with the same ±10 window.
                                ' Example: candidate at Left 300 and drop at Left 262 gives
                                ' 262-270=-8, which is in range, so the piece snaps to Left 270.
                                If triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10 And triangle13_3.Left - (ctrl.Left - 30) <= 10 And triangle13_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_3.Top = ctrl.Top
                                        triangle13_3.Left = ctrl.Left - 30
                                        triangle13_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels to the left whose "d" code is 2 or 4. Its
            ' value becomes chiffre3d for row 2, and a wrong code returns the piece and re-enables
            ' it.
            If trg2 = 1 Then
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The exact test works because the snap above set Left and Top
                                    ' to whole offsets from the anchor.
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour search is the same as in the first branch: a piece exactly 53
            ' pixels below with an "h" code of 3 or 4, which fills chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap test as in the first branch, applied after this branch's
            ' snapping.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2g with chiffre1d (4), and row 2 pairs chiffre3d with chiffre1g
            ' (7). The operands are mirrored compared with the first branch because the anchor is
            ' on the other side.
            If trg2 = 1 Then
                Dim resultat02 As New calculseul
                resultat02.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    resultat02.chiffre1.Text = chiffre2g
                    resultat02.chiffre2.Text = chiffre1d
                    resultat02.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' If chiffre2g equals chiffre1d, chiffre1d is shown first.
                    If chiffre2g > chiffre1d Then
                        resultat02.chiffre1.Text = chiffre2g
                        resultat02.chiffre2.Text = chiffre1d
                    Else
                        resultat02.chiffre1.Text = chiffre1d
                        resultat02.chiffre2.Text = chiffre2g
                    End If
                    resultat02.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat02.chiffre1.Text = chiffre2g
                        resultat02.chiffre2.Text = chiffre1d
                    Else
                        resultat02.chiffre1.Text = chiffre1d
                        resultat02.chiffre2.Text = chiffre2g
                    End If
                    resultat02.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat02.chiffre1.Text = chiffre2g
                        resultat02.chiffre2.Text = chiffre1d
                    Else
                        resultat02.chiffre1.Text = chiffre1d
                        resultat02.chiffre2.Text = chiffre2g
                    End If
                    resultat02.signe1.Text = ":"
                End If
                ' Row 2 appears only when the left-hand neighbour was accepted. It uses the same
                ' operator rules, with chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    ' il y a une 2éme ligne de calcul
                    If operation = 1 Then
                        resultat02.chiffre3.Text = chiffre3d
                        resultat02.chiffre4.Text = chiffre1g
                        resultat02.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat02.chiffre3.Text = chiffre3d
                            resultat02.chiffre4.Text = chiffre1g
                        Else
                            resultat02.chiffre3.Text = chiffre1g
                            resultat02.chiffre4.Text = chiffre3d
                        End If
                        resultat02.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat02.chiffre3.Text = chiffre3d
                            resultat02.chiffre4.Text = chiffre1g
                        Else
                            resultat02.chiffre3.Text = chiffre1g
                            resultat02.chiffre4.Text = chiffre3d
                        End If
                        resultat02.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat02.chiffre3.Text = chiffre3d
                            resultat02.chiffre4.Text = chiffre1g
                        Else
                            resultat02.chiffre3.Text = chiffre1g
                            resultat02.chiffre4.Text = chiffre3d
                        End If
                        resultat02.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built the same way as in the first branch, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    ' il y a une 3éme ligne de calcul
                    If operation = 1 Then
                        resultat02.chiffre5.Text = chiffre4h
                        resultat02.chiffre6.Text = chiffre1b
                        resultat02.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat02.chiffre5.Text = chiffre4h
                            resultat02.chiffre6.Text = chiffre1b
                        Else
                            resultat02.chiffre5.Text = chiffre1b
                            resultat02.chiffre6.Text = chiffre4h
                        End If
                        resultat02.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat02.chiffre5.Text = chiffre4h
                            resultat02.chiffre6.Text = chiffre1b
                        Else
                            resultat02.chiffre5.Text = chiffre1b
                            resultat02.chiffre6.Text = chiffre4h
                        End If
                        resultat02.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat02.chiffre5.Text = chiffre4h
                            resultat02.chiffre6.Text = chiffre1b
                        Else
                            resultat02.chiffre5.Text = chiffre1b
                            resultat02.chiffre6.Text = chiffre4h
                        End If
                        resultat02.signe3.Text = ":"
                    End If
                End If
                ' The "/" filling and disabling rules match the first branch, but use this
                ' branch's trd2 and trh2 flags.
                If trd2 = 0 Then
                    resultat02.chiffre3.Text = "/"
                    resultat02.chiffre4.Text = "/"
                    resultat02.resultat2.Text = "/"
                    resultat02.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat02.chiffre5.Text = "/"
                    resultat02.chiffre6.Text = "/"
                    resultat02.resultat3.Text = "/"
                    resultat02.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat02.total.Text = "/"
                    resultat02.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are applied only to rows that exist, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    resultat02.m1.Text = nombrechiffre & " x"
                    resultat02.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat02.m3.Text = nombrechiffre & " x"
                        resultat02.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat02.m5.Text = nombrechiffre & " x"
                        resultat02.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' seuls - 1 triangle et en obs bas
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side placement anchored. It reads the
            ' candidate's "h" side and puts triangle13_3 53 pixels above the candidate.
            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test means Top is within 10 of candidate.Top minus 53.
                                ' Example: candidate Top 200 gives a target of 147, and a drop at
                                ' Top 150 gives 150-200+53=3, so it snaps.
                                If triangle13_3.Top - ctrl.Top + 53 <= 10 And triangle13_3.Top - ctrl.Top + 53 >= -10 And triangle13_3.Left - ctrl.Left <= 10 And triangle13_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The Left is copied from the candidate, so the two pieces
                                        ' line up vertically.
                                        triangle13_3.Top = ctrl.Top - 53
                                        triangle13_3.Left = ctrl.Left
                                        triangle13_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels to the left with a "d" code of 2 or 4,
            ' which fills chiffre3d for row 2.
            If trg3 = 1 Then
                ' il y a 1 triangle en obs gauche
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' A wrong code here undoes a placement that has already
                                    ' snapped and disabled the piece, so the piece is re-enabled
                                    ' before it is sent back.
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed piece exactly 30 pixels to the right whose "g" code is 1 or 4. A
            ' wrong code sends triangle13_3 back and re-enables it.
            If trg3 = 1 Then
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle13_3.Left + 30 = ctrl3.Left And triangle13_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test also runs for this branch, so a snap onto a spot already taken by
            ' an odd-suffixed piece is undone.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the bottom-anchored chiffre2h with chiffre1b (9). The remaining rows
            ' follow the same layout as the second branch.
            If trg3 = 1 Then
                Dim resultat03 As New calculseul
                resultat03.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    resultat03.chiffre1.Text = chiffre2h
                    resultat03.chiffre2.Text = chiffre1b
                    resultat03.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' If the two values are equal, chiffre1b is shown first.
                    If chiffre2h > chiffre1b Then
                        resultat03.chiffre1.Text = chiffre2h
                        resultat03.chiffre2.Text = chiffre1b
                    Else
                        resultat03.chiffre1.Text = chiffre1b
                        resultat03.chiffre2.Text = chiffre2h
                    End If
                    resultat03.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat03.chiffre1.Text = chiffre2h
                        resultat03.chiffre2.Text = chiffre1b
                    Else
                        resultat03.chiffre1.Text = chiffre1b
                        resultat03.chiffre2.Text = chiffre2h
                    End If
                    resultat03.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat03.chiffre1.Text = chiffre2h
                        resultat03.chiffre2.Text = chiffre1b
                    Else
                        resultat03.chiffre1.Text = chiffre1b
                        resultat03.chiffre2.Text = chiffre2h
                    End If
                    resultat03.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g (7) and uses the same operator and ordering
                ' rules.
                If trd3 = 1 Then
                    ' il y a une 2éme ligne de calcul
                    If operation = 1 Then
                        resultat03.chiffre3.Text = chiffre3d
                        resultat03.chiffre4.Text = chiffre1g
                        resultat03.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat03.chiffre3.Text = chiffre3d
                            resultat03.chiffre4.Text = chiffre1g
                        Else
                            resultat03.chiffre3.Text = chiffre1g
                            resultat03.chiffre4.Text = chiffre3d
                        End If
                        resultat03.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat03.chiffre3.Text = chiffre3d
                            resultat03.chiffre4.Text = chiffre1g
                        Else
                            resultat03.chiffre3.Text = chiffre1g
                            resultat03.chiffre4.Text = chiffre3d
                        End If
                        resultat03.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat03.chiffre3.Text = chiffre3d
                            resultat03.chiffre4.Text = chiffre1g
                        Else
                            resultat03.chiffre3.Text = chiffre1g
                            resultat03.chiffre4.Text = chiffre3d
                        End If
                        resultat03.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    ' il y a une 3éme ligne de calcul
                    If operation = 1 Then
                        resultat03.chiffre5.Text = chiffre4h
                        resultat03.chiffre6.Text = chiffre1b
                        resultat03.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat03.chiffre5.Text = chiffre4h
                            resultat03.chiffre6.Text = chiffre1b
                        Else
                            resultat03.chiffre5.Text = chiffre1b
                            resultat03.chiffre6.Text = chiffre4h
                        End If
                        resultat03.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat03.chiffre5.Text = chiffre4h
                            resultat03.chiffre6.Text = chiffre1b
                        Else
                            resultat03.chiffre5.Text = chiffre1b
                            resultat03.chiffre6.Text = chiffre4h
                        End If
                        resultat03.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat03.chiffre5.Text = chiffre4h
                            resultat03.chiffre6.Text = chiffre1b
                        Else
                            resultat03.chiffre5.Text = chiffre1b
                            resultat03.chiffre6.Text = chiffre4h
                        End If
                        resultat03.signe3.Text = ":"
                    End If
                End If
                ' This branch fills missing rows with "/" using trd3 and trh3, in the same way as
                ' the other branches.
                If trd3 = 0 Then
                    resultat03.chiffre3.Text = "/"
                    resultat03.chiffre4.Text = "/"
                    resultat03.resultat2.Text = "/"
                    resultat03.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat03.chiffre5.Text = "/"
                    resultat03.chiffre6.Text = "/"
                    resultat03.resultat3.Text = "/"
                    resultat03.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat03.total.Text = "/"
                    resultat03.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat03.m1.Text = nombrechiffre & " x"
                    resultat03.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat03.m3.Text = nombrechiffre & " x"
                        resultat03.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat03.m5.Text = nombrechiffre & " x"
                        resultat03.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful placement, whichever branch anchored it. Early
        ' Exit Sub rejections skip this, so a piece that is sent back is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no branch found an anchor, the piece returns to triangle13_2's position. It stays
        ' enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_3.Top = triangle13_2.Top
            triangle13_3.Left = triangle13_2.Left
        End If
    End Sub
End Class
