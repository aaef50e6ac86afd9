Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'triangle déplacement 45deg sans anneau
    Private Sub triangle45_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_6.MouseUpEvent
        ' Right button swaps to triangle45_1. The checks below do not run for triangle45_6.
        If e.button = 2 Then
            ' The right button only changes which of the two controls is visible and on top. Exit
            ' Sub skips every placement step, so a right click never snaps, counts or opens a
            ' calculation window.
            triangle45_6.Visible = False
            triangle45_1.Visible = True
            triangle45_1.BringToFront()
            Exit Sub
        End If

        ' Button codes follow the ActiveX convention: 1 is left and 2 is right. Only the left
        ' button clears _mouseDown. Any other button that is not the right one still runs the
        ' placement below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which neighbours this drop found. trg1, trg2 and trg3 mark the
        ' anchor of each of the three attempts, and trd* and trh* mark the two further sides
        ' checked once that anchor exists. They are not declared in this method, so they must be
        ' cleared on every release, or matches from an earlier drop would carry over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers for this piece's own three sides (g, d and h). Each becomes the
        ' partner of a neighbour's edge number in the calculation window. For example, chiffre1g
        ' is paired with the left anchor's chiffre2d.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8

        'recherche position 1 gauche
        For a = 1 To 61 Step 1
            ' The a loop (1 to 61) and this b loop (1, 3, 5) build 183 candidate names, and only
            ' odd suffixes are anchors. Each name triggers a full scan of Panel1.Controls, so the
            ' cost grows with both the name count and the number of controls.
            For b = 1 To 5 Step 2
                ' The name is built as text, so a name with no matching control on the panel is
                ' simply never found.
                triangle = "triangle" & a & "_" & b
                With Me.Panel1
                    For Each ctrl In .Controls
                        If ctrl.Name = triangle Then
                            ' A disabled candidate is one already placed on the board. The Top
                            ' test allows snapping only when the piece is dropped higher than
                            ' socle1's top minus one triangle height, so a drop near or below that
                            ' line never attaches in this attempt.
                            If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Mid from character 9 strips the 8-letter prefix "triangle". For
                                ' triangle12_3, Mid gives "12_3" and couleur1 becomes "coul12_3d",
                                ' naming the candidate's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                                ' couleur_triangle() runs for every disabled candidate, near or
                                ' not. Its outcome in couleur is only looked at when the proximity
                                ' test below passes.
                                couleur_triangle()
                                ' The proximity window is ±10 pixels around the spot 30 pixels
                                ' right of the candidate, at the same Top. Example: a candidate at
                                ' Top 200, Left 100 and a drop at Top 205, Left 138 give 205 - 200
                                ' = 5 and 138 - 130 = 8. Both are within 10, so the piece snaps to
                                ' Top 200, Left 130.
                                If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left + 30) <= 10 And triangle45_6.Left - (ctrl.Left + 30) >= -10 Then
                                    ' The candidate's d side is accepted for couleur 1 to 4. Any
                                    ' other value rejects the whole drop at once, even if another
                                    ' candidate could have matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                        chiffrage()
                                        ' chiffrage() runs with chiffre naming the same side. Its
                                        ' result is taken from chiffred and kept in chiffre2d as
                                        ' the first number of the first row.
                                        chiffre2d = chiffred
                                        ' Snapping to the exact offset matters, because the side
                                        ' searches below compare positions with strict equality,
                                        ' not with the ±10 window.
                                        triangle45_6.Top = ctrl.Top
                                        triangle45_6.Left = ctrl.Left + 30
                                        ' Disabling marks this piece as placed, the same state
                                        ' every search uses to recognise board pieces. The For
                                        ' Each keeps scanning after a match, so later candidates
                                        ' are tested against the snapped position.
                                        triangle45_6.Enabled = False
                                        trg1 = 1
                                    Else
                                        ' When the colour is rejected, the piece goes back to
                                        ' triangle45_1's position and nothing is counted or shown.
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                End With
            Next
        Next

        'recherche position 2 droit
        If trg1 = 1 Then
            ' This runs only once a left anchor exists. It looks for a second placed piece exactly
            ' 30 pixels to the right at the same Top.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    With Me.Panel1
                        For Each ctrl2 In .Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Here the neighbour's g side is read, because that side faces
                                    ' this piece from the right. The Mid step works the same way
                                    ' as in the anchor search.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact equality works because the piece was just snapped to
                                    ' whole offsets. A neighbour even 1 pixel off is not found,
                                    ' and its row later shows "/".
                                    If triangle45_6.Left + 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                        ' A g side passes only for couleur 1 or 4. A mismatch
                                        ' undoes the whole drop, including the anchor already
                                        ' found, and re-enables the piece so it can be dragged
                                        ' again.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre3g becomes the first number of the second
                                            ' row, paired with chiffre1d.
                                            chiffre3g = chiffreg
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
                    End With
                Next
            Next
        End If

        'recherche position 3 haut
        If trg1 = 1 Then
            ' This is the third side: a placed piece whose Top is exactly 53 pixels above this
            ' one, with an equal Left.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    With Me.Panel1
                        For Each ctrl3 In .Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' The b side of the piece above is the one named for the
                                    ' colour and number lookups.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                        ' A b side passes only for couleur 2 or 4. Otherwise the
                                        ' drop is undone as for the other sides.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is also written by the second attempt. It
                                            ' becomes the first number of the third row, paired
                                            ' with chiffre1h.
                                            chiffre4b = chiffreb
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
                    End With
                Next
            Next
        End If

        'verifier position disponible
        For h = 1 To 61 Step 1
            ' Even suffixes 2, 4 and 6 name the other family of triangles. This pass checks that
            ' none of them, once placed, already sits exactly on the spot this piece snapped to.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                With Me.Panel1
                    For Each ctrl4 In .Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test leaves out this piece itself. triangle45_6 has an
                                ' even suffix and, once disabled, would otherwise always match its
                                ' own position.
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then
                                    ' An occupied spot cancels the drop: the piece returns to
                                    ' triangle45_1's position and is re-enabled. This happens
                                    ' before any window opens or the counter moves.
                                    triangle45_6.Enabled = True
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                End With
            Next
        Next

        ' This is reached only if no rejection above has exited. A new calculseul window is
        ' created on each successful drop and is referenced only inside this block.
        If trg1 = 1 Then
            Dim calculseul As New calculseul()
            calculseul.Show()
            ' Timer2 and valide.Text are set together with opening the window. What they drive is
            ' handled outside this method.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves chiffre1, chiffre2 and signe1 as the new window created them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first, so the difference shown is never negative.
                ' Example: chiffre2d = 5 and chiffre1g = 2 give 5 - 2, while chiffre2d = 1 takes
                ' the Else branch and gives 2 - 1. Equal values also take the Else branch, which
                ' shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields only 1 or 2,
                ' because Rnd lies in [0, 1). For example, Rnd = 0.7 gives Int(2.4) = 2, so the
                ' operands are swapped.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found. Pairing and
            ' ordering follow the same rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' For "+" the neighbour's number always comes first, with no comparison.
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' The third row comes from the piece above, with chiffre1h as this piece's number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' A missing side is shown as "/" and its result box is disabled, so the window only
            ' asks for rows that exist.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the first row present there is no total to work out, so that box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each active row get nombrechiffre
            ' followed by " x" as a prefix. m1 and m2 are always set, because the first row always
            ' exists on this path.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' This second attempt runs only if no left anchor was found. The anchor is now sought on
        ' the right of this piece.
        If trg1 = 0 Then
            'recherche position 1 droit
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    With Me.Panel1
                        For Each ctrl In .Controls
                            If ctrl.Name = triangle Then
                                ' The same drop-height limit applies as in the first attempt.
                                If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                                    ' The anchor's g side is read because it faces this piece from
                                    ' the right.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The target spot is 30 pixels left of the candidate. Example:
                                    ' a candidate at Left 130, Top 200 and a drop at Left 95, Top
                                    ' 196 give 95 - 100 = -5 and 196 - 200 = -4, both within ±10,
                                    ' so the piece snaps to Left 100, Top 200.
                                    If triangle45_6.Top - ctrl.Top <= 10 And triangle45_6.Top - ctrl.Top >= -10 And triangle45_6.Left - (ctrl.Left - 30) <= 10 And triangle45_6.Left - (ctrl.Left - 30) >= -10 Then
                                        ' A g side accepts couleur 1 or 4 only. Anything else
                                        ' sends the piece back and ends the handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                            chiffrage()
                                            chiffre2g = chiffreg
                                            triangle45_6.Top = ctrl.Top
                                            triangle45_6.Left = ctrl.Left - 30
                                            triangle45_6.Enabled = False
                                            trg2 = 1
                                            ' gauche is set only in this attempt, and nothing in
                                            ' this handler reads it.
                                            gauche = 1
                                        Else
                                            ' A rejection at the anchor step resets the position
                                            ' only, as in the first attempt.
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    End With
                Next
            Next

            If trg2 = 1 Then
                'recherche position 2 droit
                For c = 1 To 61 Step 1
                    ' With the anchor on the right, the other horizontal neighbour is sought on
                    ' the opposite side.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        With Me.Panel1
                            For Each ctrl2 In .Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        ' That neighbour must sit exactly 30 pixels to the left at
                                        ' the same Top, and its d side, which faces this piece, is
                                        ' read.
                                        If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                            ' A d side accepts couleur 1 to 4, the widest set of
                                            ' the three side kinds.
                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                ' chiffre3d becomes the first number of the second
                                                ' row, paired with chiffre1g.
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
                        End With
                    Next
                Next
            End If

            ' The search above the piece is the same as in the first attempt, writing chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                'recherche position 3 haut
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        With Me.Panel1
                            For Each ctrl3 In .Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                        couleur_triangle()
                                        If triangle45_6.Top - 53 = ctrl3.Top And triangle45_6.Left = ctrl3.Left Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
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
                        End With
                    Next
                Next
            End If

            'verifier position disponible
            For h = 1 To 61 Step 1
                ' This is the same occupancy check as in the first attempt, applied to the spot
                ' chosen by the second.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    With Me.Panel1
                        For Each ctrl4 In .Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then
                                        triangle45_6.Enabled = True
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    End With
                Next
            Next
            ' Filling the window mirrors the first attempt with the sides swapped: chiffre2g pairs
            ' with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first for subtraction, as before. For example,
                    ' chiffre2g = 3 and chiffre1d = 2 give 3 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour found by the d-side search.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' The third row again comes from the piece directly above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' The same "/" placeholders and disabled result boxes apply to sides without a
                ' neighbour.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The same multiplier labels are set, limited to the rows that were filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If 'fin trg1=0

        ' This third attempt runs only when neither horizontal anchor was found. The anchor is a
        ' placed piece directly above.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    With Me.Panel1
                        For Each ctrl In .Controls
                            If ctrl.Name = triangle Then
                                ' The same height limit applies to where the drop may land.
                                If ctrl.Enabled = False And triangle45_6.Top < socle1.Top - triangle1_1.Height Then
                                    ' The anchor's b side is the one facing this piece from above.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The window is ±10 pixels around the spot 53 pixels below the
                                    ' candidate, at the same Left. Example: a candidate at Top
                                    ' 100, Left 60 and a drop at Top 158, Left 57 give 158 - 100 -
                                    ' 53 = 5 and 57 - 60 = -3. Both are in range, so the piece
                                    ' snaps to Top 153, Left 60.
                                    If triangle45_6.Top - ctrl.Top - 53 <= 10 And triangle45_6.Top - ctrl.Top - 53 >= -10 And triangle45_6.Left - ctrl.Left <= 10 And triangle45_6.Left - ctrl.Left >= -10 Then

                                        ' A b side accepts couleur 2 or 4 only.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The 53-pixel vertical step matches the offset used
                                            ' by every search above the piece, so the later exact
                                            ' comparisons line up.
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
                    End With
                Next
            Next

            ' This looks for a neighbour exactly 30 pixels to the left, reading its d side into
            ' chiffre3d and setting trd3.
            If trg3 = 1 Then
                'recherche position 2 droit
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        With Me.Panel1
                            For Each ctrl2 In .Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        ' Strict equality is used again, relying on the snap just
                                        ' made.
                                        If triangle45_6.Left - 30 = ctrl2.Left And triangle45_6.Top = ctrl2.Top Then
                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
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
                        End With
                    Next
                Next
            End If
            ' This looks for a neighbour exactly 30 pixels to the right, reading its g side into
            ' chiffre4g and setting trh3. In this attempt the third row comes from the right side,
            ' not from above.
            If trg3 = 1 Then
                'recherche position 3 gauche
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        With Me.Panel1
                            For Each ctrl3 In .Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle45_6.Left + 30 = ctrl3.Left And triangle45_6.Top = ctrl3.Top Then
                                            ' A g side accepts couleur 1 or 4. Otherwise the whole
                                            ' drop is undone and the piece is re-enabled.
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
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
                        End With
                    Next
                Next
            End If

            'verifier position disponible
            For h = 1 To 61 Step 1
                ' The same occupancy check applies to the third attempt's spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    With Me.Panel1
                        For Each ctrl4 In .Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle45_6" Then
                                        triangle45_6.Enabled = True
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    End With
                Next
            Next

            ' The rows for this attempt are chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction order example: chiffre2b = 4 and chiffre1h = 8 take the Else
                    ' branch and show 8 - 4.
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' The second row uses the left neighbour, paired with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row comes from the right neighbour found above, paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' The same placeholders apply to sides that found no neighbour.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The multiplier prefixes are set only for the rows filled in this attempt.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If 'fin if trg1=0 and trg2=0

        ' If no attempt found an anchor, the piece returns to triangle45_1's position. It stays
        ' enabled, since only a successful anchor disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_6.Top = triangle45_1.Top
            triangle45_6.Left = triangle45_1.Left
        End If


        ' The counter moves once per successful placement, whichever attempt succeeded. Any
        ' earlier exit in the handler skips it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            ' compteurtriangle is assigned to Text through Visual Basic's implicit conversion to a
            ' string.
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
