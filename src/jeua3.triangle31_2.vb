' Handles the release of the dragged triangular piece triangle31_2 on a board of placed pieces.
' The right button swaps the piece for triangle31_3. Any other button tries to fit the piece next
' to an already placed piece: first to its right, then to its left, then below it. A fit is kept
' only if the colour code on each touching side is allowed and no placed even-numbered piece
' already sits on that spot; otherwise the piece goes back to triangle31_1's position. Each kept
' fit reads the touching sides' numbers, opens a calculseul form with one exercise row per
' touching pair, and raises the placed-piece counter. A piece counts as placed when Enabled is
' False; every scan here uses that test, and this piece sets it on itself once it fits.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle31_2, and nothing here checks _mouseDown before the
    ''' drop logic, so a release runs the checks whether or not a drag took place.
    ''' </summary>
    Private Sub triangle31_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_2.MouseUpEvent
        ' The right button hides this piece and shows triangle31_3 in its place, then leaves without
        ' the drop checks below.
        If e.button = 2 Then
            triangle31_2.Visible = False
            triangle31_3.Visible = True
            ' BringToFront puts the swapped-in piece on top of the panel's z-order, so overlapping
            ' controls do not hide it.
            triangle31_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. A release with any button other than 2 still
        ' runs every drop check below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are cleared on every release, so a match from an earlier drop
        ' cannot leak into this one. trg records the first contact, and trd and trh record the two
        ' further neighbours checked for that case; the digit 1, 2 or 3 names the case: right of,
        ' left of or below a placed piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's sides. 1g is paired with a neighbour on its
        ' left, 1d with one on its right and 1h with one directly above it.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2

        ' First case: look for a placed piece that this one can sit to the right of. Only suffixes
        ' 1, 3 and 5 are scanned, so triangle31_2, with its even suffix, is never compared with
        ' itself here. Each candidate name costs a full pass over Panel1.Controls, giving 61 × 3
        ' passes in all.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A first contact is accepted only while the piece's Top is above
                        ' socle1.Top minus one piece height. For example, with socle1.Top 500 and
                        ' a height of 53, the piece must be released with Top under 447.
                        If ctrl.Enabled = False And triangle31_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle5_3" gives "coul5_3d". The trailing letter picks the side
                            ' whose colour is wanted, here d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read only
                            ' after it returns.
                            couleur_triangle()
                            ' The snap window is 10 pixels either way around the spot 30 pixels
                            ' right of the placed piece, at the same height. For example, a placed
                            ' piece at Left 100, Top 200 and a release at Left 125, Top 205 give
                            ' offsets -5 and 5, both inside, so the piece moves to Left 130, Top
                            ' 200.
                            If (triangle31_2.Top - (ctrl.Top)) <= 10 And (triangle31_2.Top - (ctrl.Top)) >= -10 And (triangle31_2.Left - (ctrl.Left + 30)) <= 10 And (triangle31_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colour codes 1 and 4 are accepted on the placed piece's d
                                ' side. Any other code sends the piece back and ends the handler
                                ' at once, so no form opens and the counter does not move.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the same side before chiffrage() is called,
                                    ' and the number is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact spot rather than left at the
                                    ' release point, so the neighbour checks below can compare
                                    ' positions with plain equality.
                                    triangle31_2.Top = ctrl.Top
                                    triangle31_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way
                                    ' every scan here recognises placed pieces.
                                    triangle31_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle31_1's position is the return point for every
                                    ' rejected drop in this handler.
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour for the first case: a placed piece exactly 30 pixels to the right at
        ' the same Top, whose g side must carry colour 3 or 4. Its number goes to chiffre3g and is
        ' later paired with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, after a snap to Left 130, Top 200, a placed piece
                                ' at Left 160, Top 200 matches.
                                If ((triangle31_2.Left) + 30 = ctrl2.Left) And triangle31_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here re-enables the piece, undoing the
                                        ' placed mark set by the snap, before sending it back.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check for the first case: a placed piece directly above, 53 pixels higher at the
        ' same Left, whose b side must carry colour 2 or 4. Its number goes to chiffre4b and is
        ' paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, after a snap to Top 200, a placed piece at Top 147
                                ' with the same Left matches.
                                If (triangle31_2.Top - 53) = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Collision check over pieces with suffixes 2, 4 and 6: if any placed one sits at exactly
        ' this piece's Top and Left, the drop is cancelled. The name test stops triangle31_2 from
        ' matching itself, since it falls in this range and may just have been disabled by the
        ' snap. The check runs even when nothing snapped, and then compares against the raw
        ' release position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle31_2.Top = ctrl4.Top _
                           And triangle31_2.Left = ctrl4.Left _
                           And ctrl4.Name <> "triangle31_2" Then
                                ' The piece leaves enabled, so later scans no longer treat it as
                                ' placed, and the handler exits before any form or counter update.
                                triangle31_2.Enabled = True
                                triangle31_2.Top = triangle31_1.Top
                                triangle31_2.Left = triangle31_1.Left
                                triangle31_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' An exercise form opens only for an accepted first contact. Show() runs before the labels
        ' are filled, so they are set on a form that is already visible.
        If trg1 = 1 Then
            Dim t As New calculseul()
            t.Show()
            ' operation selects the exercise by the sign written: 1 gives +, 2 gives -, 3 gives x,
            ' 4 gives :. Row 1 pairs this piece's left number, chiffre1g, with the right-side
            ' number of the piece it sits against.
            If operation = 1 Then
                t.chiffre1.Text = chiffre2d
                t.chiffre2.Text = chiffre1g
                t.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, then Int(2 * Rnd() + 1) yields 1 or 2
                ' with equal odds. Rnd lies in [0, 1), so the sum runs from 1 to just under 3; for
                ' example, 0.7 gives 2.4, which truncates to 2 and puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = ":"
            End If

            ' Row 2 is filled only if the right neighbour was found. It pairs that piece's g
            ' number, chiffre3g, with chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    t.chiffre3.Text = chiffre3g
                    t.chiffre4.Text = chiffre1d
                    t.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own operand order, so rows of one form can
                    ' differ in order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the number from the piece above, chiffre4b, with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    t.chiffre5.Text = chiffre4b
                    t.chiffre6.Text = chiffre1h
                    t.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                    Else
                        t.chiffre5.Text = chiffre1h
                        t.chiffre6.Text = chiffre4b
                    End If
                    t.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                t.chiffre3.Text = "/"
                t.chiffre4.Text = "/"
                t.resultat2.Text = "/"
                t.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                t.chiffre5.Text = "/"
                t.chiffre6.Text = "/"
                t.resultat3.Text = "/"
                t.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists, that is, when the
            ' piece touched a single placed piece.
            If trd1 = 0 And trh1 = 0 Then
                t.total.Text = "/"
                t.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                t.m1.Text = nombrechiffre & " x"
                t.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    t.m3.Text = nombrechiffre & " x"
                    t.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    t.m5.Text = nombrechiffre & " x"
                    t.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second case, tried only when the first found nothing: the piece may sit to the left of a
        ' placed piece. The target spot is 30 pixels left of that piece, with the same 10-pixel
        ' window and height limit, and the placed piece's g side must carry colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a placed piece at Left 100, Top 200 and a release
                                ' at Left 78, Top 193 give 78 - 70 = 8 and -7, both inside, so the
                                ' piece moves to Left 70, Top 200.
                                If (triangle31_2.Top - (ctrl.Top)) <= 10 And (triangle31_2.Top - (ctrl.Top)) >= -10 And (triangle31_2.Left - (ctrl.Left - 30)) <= 10 And (triangle31_2.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_2.Top = ctrl.Top
                                        triangle31_2.Left = ctrl.Left - 30
                                        triangle31_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour for this case lies exactly 30 pixels to the left at the same
            ' Top. Its d side must carry colour 1 or 4, and its number is later paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle31_2.Left) - 30 = ctrl2.Left) And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' As in the first case, a piece exactly 53 pixels above with colour 2 or 4 on its b
            ' side supplies chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle31_2.Top - 53) = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The collision check is repeated because the piece may now sit at a new snapped spot,
            ' left of the placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top _
                               And triangle31_2.Left = ctrl4.Left _
                               And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 here pairs the right-hand piece's g number, chiffre2g, with this piece's right
            ' number, chiffre1d. Rows 2 and 3 follow the same operation rules as in the first
            ' case.
            If trg2 = 1 Then
                Dim t As New calculseul()
                t.Show()
                If operation = 1 Then
                    t.chiffre1.Text = chiffre2g
                    t.chiffre2.Text = chiffre1d
                    t.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = ":"
                End If
                ' chiffre3d comes from the neighbour on the left and is matched with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4b
                        t.chiffre6.Text = chiffre1h
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            t.chiffre5.Text = chiffre4b
                            t.chiffre6.Text = chiffre1h
                        Else
                            t.chiffre5.Text = chiffre1h
                            t.chiffre6.Text = chiffre4b
                        End If
                        t.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are filled with "/" as before, driven by this case's trd2 and trh2
                ' flags.
                If trd2 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third case, tried only when neither side contact was found: the piece may hang below a
        ' placed piece, 53 pixels lower at the same Left, again within 10 pixels and under the
        ' height limit. The placed piece's b side must carry colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a placed piece at Top 100, Left 60 and a release at
                                ' Top 150, Left 64 give 150 - 100 - 53 = -3 and 4, both inside, so
                                ' the piece moves to Top 153, Left 60.
                                If (triangle31_2.Top - (ctrl.Top) - 53) <= 10 And (triangle31_2.Top - (ctrl.Top) - 53) >= -10 And (triangle31_2.Left - (ctrl.Left)) <= 10 And (triangle31_2.Left - (ctrl.Left)) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top comes from the placed piece plus 53 rather than from
                                        ' the release point, so the exact side offsets tested next
                                        ' line up.
                                        triangle31_2.Top = ctrl.Top + 53
                                        triangle31_2.Left = ctrl.Left
                                        triangle31_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A left neighbour exactly 30 pixels away at the same Top must show colour 1 or 4 on
            ' its d side. Its number goes to chiffre3d, to be paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle31_2.Left - 30) = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A right neighbour exactly 30 pixels away at the same Top must show colour 3 or 4 on
            ' its g side. Its number goes to chiffre4g and is flagged by trh3, even though this
            ' neighbour sits beside the piece rather than above it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle31_2.Left) + 30 = ctrl3.Left) And triangle31_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The collision check is run again for the snapped spot below the placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top _
                               And triangle31_2.Left = ctrl4.Left _
                               And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper piece's b number with chiffre1h, row 2 the left neighbour's
            ' number with chiffre1g, and row 3 the right neighbour's number with chiffre1d.
            If trg3 = 1 Then
                Dim t As New calculseul()
                t.Show()
                If operation = 1 Then
                    t.chiffre1.Text = chiffre2b
                    t.chiffre2.Text = chiffre1h
                    t.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        t.chiffre1.Text = chiffre2b
                        t.chiffre2.Text = chiffre1h
                    Else
                        t.chiffre1.Text = chiffre1h
                        t.chiffre2.Text = chiffre2b
                    End If
                    t.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4g
                        t.chiffre6.Text = chiffre1d
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            t.chiffre5.Text = chiffre4g
                            t.chiffre6.Text = chiffre1d
                        Else
                            t.chiffre5.Text = chiffre1d
                            t.chiffre6.Text = chiffre4g
                        End If
                        t.signe3.Text = ":"
                    End If
                End If
                ' Missing rows for this case are filled with "/" according to trd3 and trh3.
                If trd3 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' With no first contact in any case, the piece returns to triangle31_1's position. It is
        ' not disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_2.Top = triangle31_1.Top
            triangle31_2.Left = triangle31_1.Left

        End If

        ' Only a kept fit reaches here with a flag set, since every rejection exits earlier. The
        ' count of placed pieces goes up by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
