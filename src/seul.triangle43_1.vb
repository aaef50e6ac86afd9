' Handles the release of triangle43_1 on Panel1: a right-button release swaps it for triangle43_2,
' and other releases try to snap it against a placed piece (a disabled control named
' triangle<n>_<even>). Three anchor positions are tried in turn: to the right of a piece, to the
' left of a piece, then 53 pixels above one. Once anchored, it also checks exact neighbours on the
' other sides. Each accepted side adds an operand pair to a new calculseul window and the
' placement counter goes up. A rejected drop sends the piece back to triangle43_2's position.
Imports System.Math

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on triangle43_1. Every snap test reads and writes class-level
    ''' state: the tr* flags, the chiffre* values, couleur1, couleur, chiffre, operation,
    ''' chiffremultiple and nombrechiffre. The helpers couleur_triangle and chiffrage hand their
    ''' answers back through those shared fields, so the order of assignment, call and read in each
    ''' block must be kept. Every early Exit Sub skips the counter update at the end, so a rejected
    ''' drop is never counted.
    ''' </summary>
    Private Sub triangle43_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_1.MouseUpEvent
        ' Button 2 (right in the VB6 button codes) swaps triangle43_1 for triangle43_2. The handler
        ' leaves here, so the snap logic below does not run for triangle43_1.
        If e.button = 2 Then
            triangle43_1.Visible = False
            triangle43_2.Visible = True
            triangle43_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag. A release with any code other than 1 or 2 leaves
        ' _mouseDown unchanged but still goes through all the snap logic below.
        If e.button = 1 Then _mouseDown = False
        'aimant
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' These flags are not declared locally, so they keep their values between drops. Clearing
        ' all nine here stops a success from an earlier drop from opening a result window or
        ' bumping the counter for this one.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed values for this piece's own sides. They are the partner operands that each
        ' neighbour's value is paired with in the result window, for example chiffre1g with
        ' chiffre2d when the piece sits to the right of an anchor.
        chiffre1g = 3 : chiffre1d = 4 : chiffre1b = 3

        ' First strategy: find a placed piece on whose right side triangle43_1 can sit. Names are
        ' built from 1 to 61 with even suffixes 2, 4 and 6, and each built name scans all of
        ' Panel1.Controls, so a match costs 183 full passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top limit leaves out
                        ' pieces lying lower than one piece height above socle1, so those cannot
                        ' serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the number part. For triangle12_4 that gives "12_4" and couleur1
                            ' becomes "coul12_4d"; a length of 12 just takes the rest of the
                            ' string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for its side effect: the test below reads
                            ' couleur right after it, so couleur1 must be set first.
                            couleur_triangle()
                            ' Snap window of ±10 pixels on both axes around the point 30 pixels
                            ' right of the anchor. Example: anchor at Left 100, Top 200, piece
                            ' dropped at Left 135, Top 195; the offsets are 5 and -5, so it snaps
                            ' to Left 130, Top 200.
                            If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left + 30) <= 10 And triangle43_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side any couleur from 1 to 4 is accepted. Any other
                                ' value rejects the whole drop at once, even if another anchor
                                ' might have matched later in the scan.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' Same name pattern as couleur1, but in chiffre, which
                                    ' chiffrage reads. Its answer is taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle43_1.Top = ctrl.Top
                                    triangle43_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle43_1 as placed. From here on it also
                                    ' matches the Enabled = False tests in later scans, which is
                                    ' why the overlap check below has to exclude its own name.
                                    triangle43_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece to triangle43_2's position.
                                    ' Enabled is left alone because the piece has not been
                                    ' disabled by this branch.
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once anchored, look for a second placed piece touching triangle43_1's right side. The
        ' snap has already set exact coordinates, so equality is tested rather than a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's side is asked for with the "g" suffix, the
                                ' opposite of the anchor's "d", because the neighbour faces the
                                ' piece from the other side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle43_1.Left + 30) = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                    ' Only couleur 2 or 4 are accepted on this side; 1 or 3 cause
                                    ' a rejection even though the anchor side accepted them.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        ' Re-enabling is needed because the anchor step disabled
                                        ' the piece. Without it, a piece sent back would still
                                        ' count as placed and could not be dragged again.
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'si le 2è triangle est posé et valide alors 3 ème triangle 1er rangee
        If trg1 = 1 Then
            ' Third neighbour of the right-anchored piece: a placed piece whose Top is exactly 53
            ' pixels lower at the same Left, with its value read through the "h" suffix.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle43_1.Top + 53) = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                    ' This side accepts only couleur 1 or 4. A mismatch undoes the
                                    ' whole placement, including the neighbour found just above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names (_1, _3, _5): if a placed piece already sits
        ' at exactly the same Top and Left, the drop is undone. It runs whether or not an anchor
        ' was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle43_1 has an odd suffix and may have just been disabled, so
                            ' without the name test it would match itself and every successful
                            ' snap would be undone.
                            If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                triangle43_1.Enabled = True
                                triangle43_1.Top = triangle43_2.Top
                                triangle43_1.Left = triangle43_2.Left
                                triangle43_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'resultat colonnes
        If trg1 = 1 Then
            ' A new calculseul window is opened for each successful drop; nothing here closes an
            ' earlier one. Row 1 is always filled from the anchor, rows 2 and 3 only when their
            ' neighbours were found.
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            'multiplication
            valide.Text = "1"
            ' operation picks the sign and operand order for every row. A value outside 1 to 4
            ' leaves the operand fields and sign of that row as they are.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first. Example: chiffre2d = 2 and
                ' chiffre1g = 3 gives chiffre1 = 3, chiffre2 = 2 and signe1 "-".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds; the two operands of the product swap at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, the greater first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's value, chiffre3g, with this piece's
            ' chiffre1d, using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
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
                    If mul = 1 Then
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
            ' Row 3 pairs the value of the piece below, chiffre4h, with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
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
                    If mul = 1 Then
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
            ' A missing neighbour turns its row into "/" placeholders and disables the matching
            ' answer field, so no answer is asked for on that row.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' With only row 1 filled there is nothing to total, so the total field is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            'fin du resultat
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
                ' followed by " x"; rows shown as "/" keep their labels.
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'synthese
        If trg1 = 0 Then
            'aimant
            For a = 1 To 61
                ' Second strategy, tried only when the first found no anchor: the piece sits to
                ' the left of a placed piece, which is read through its "g" side and must have
                ' couleur 2 or 4.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target point is 30 pixels left of the anchor, ±10 on each axis.
                                ' Example: anchor at Left 100, Top 200, piece dropped at Left 65,
                                ' Top 206; the offsets are -5 and 6, so it snaps to Left 70, Top
                                ' 200.
                                If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left - 30) <= 10 And triangle43_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_1.Top = ctrl.Top
                                        triangle43_1.Left = ctrl.Left - 30
                                        triangle43_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path.
                                        gauche = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour is looked for 30 pixels further left, on the
                                    ' side away from the anchor, and read through its "d" side,
                                    ' which accepts couleur 1 to 4 as in the first strategy.
                                    If (triangle43_1.Left - 30) = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'si le 2è triangle est posé et valide alors 3 ème triangle 1er rangee
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The piece below is tested exactly as in the first strategy;
                                    ' a match stores chiffre4h and sets trh2.
                                    If (triangle43_1.Top + 53) = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check and self-exclusion as in the first strategy, repeated because the
            ' piece may have snapped to a new spot here.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'resultat colonnes
            If trg2 = 1 Then
                ' Result window for the left-anchored case: row 1 pairs the anchor's chiffre2g
                ' with this piece's chiffre1d, and row 2 pairs chiffre3d with chiffre1g, mirroring
                ' the first strategy.
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                'multiplication
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same greater-first rule. Example: chiffre2g = 5 and chiffre1d = 4 gives
                    ' chiffre1 = 5, chiffre2 = 4.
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
                    If mul = 1 Then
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
                    If operation = 1 Then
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
                        If mul = 1 Then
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
                    If operation = 1 Then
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
                        If mul = 1 Then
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
                ' Blanking rules for the missing rows and the total match the first strategy,
                ' driven here by trd2 and trh2.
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

                'fin du resultat 

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


            'si le 2è triangle en delta est posé et valide alors 2eme operation en delta & 3eme delta
            'aimant

            If trg1 = 0 And trg2 = 0 Then
                ' Third strategy, reached only when neither side anchor matched: the piece sits 53
                ' pixels above a placed piece, read through its "h" side, which must have couleur
                ' 1 or 4.
                For a = 1 To 61
                    For b = 2 To 6 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Rewritten, the test asks that triangle43_1.Top lie within
                                    ' ±10 of ctrl.Top - 53. Example: anchor Top 300, Left 100,
                                    ' piece dropped at Top 255, Left 95; 255 - 300 + 53 = 8 and
                                    ' the Left offset is -5, so it snaps to Top 247, Left 100.
                                    If triangle43_1.Top - ctrl.Top + 53 <= 10 And triangle43_1.Top - ctrl.Top + 53 >= -10 And triangle43_1.Left - ctrl.Left <= 10 And triangle43_1.Left - ctrl.Left >= -10 Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            chiffrage()
                                            chiffre2h = chiffreh
                                            triangle43_1.Top = ctrl.Top - 53
                                            triangle43_1.Left = ctrl.Left
                                            triangle43_1.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            ' As in the other strategies, a bad couleur on the
                                            ' anchor returns the piece without re-enabling it.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        ' Neighbours of the top-anchored piece are searched at
                                        ' exactly 30 pixels to the left ("d" side, couleur 1 to
                                        ' 4), then 30 to the right ("g" side, couleur 2 or 4).
                                        If (triangle43_1.Left - 30) = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle43_1.Top = triangle43_2.Top
                                                triangle43_1.Left = triangle43_2.Left
                                                triangle43_1.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                'si le 2è triangle est posé et valide alors 3 ème triangle 1er rangee
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If (triangle43_1.Left + 30) = ctrl3.Left And triangle43_1.Top = ctrl3.Top Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                triangle43_1.Top = triangle43_2.Top
                                                triangle43_1.Left = triangle43_2.Left
                                                triangle43_1.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Overlap check again, for the position set by the third strategy.
                For h = 1 To 61
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                        triangle43_1.Enabled = True
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                'resultat colonnes
                If trg3 = 1 Then
                    ' Row 1 here pairs the lower piece's chiffre2h with this piece's chiffre1b.
                    Dim calcul As calculseul
                    calcul = New calculseul
                    calcul.Show()
                    Timer2.Enabled = True
                    'multiplication
                    valide.Text = "1"

                    If operation = 1 Then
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
                        If mul = 1 Then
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
                        If operation = 1 Then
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
                            If mul = 1 Then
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
                        If operation = 1 Then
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
                            If mul = 1 Then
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

                    ' Missing rows are blanked with "/" and their answer fields disabled, with the
                    ' same rules as the other two strategies, driven by trd3 and trh3.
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

                    'fin du resultat
                    If chiffremultiple = 1 Then
                        calcul.m1.Text = nombrechiffre & " x"
                        calcul.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcul.m3.Text = nombrechiffre & " x"
                            calcul.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calcul.m5.Text = nombrechiffre & " x"
                            calcul.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
        End If

        ' Reached only after a drop that was not rejected. An anchor from any strategy counts as
        ' one placed piece, and the count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was in range, so the piece goes back to triangle43_2's position. Enabled is
        ' not touched, because nothing disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_1.Top = triangle43_2.Top
            triangle43_1.Left = triangle43_2.Left
        End If
    End Sub
End Class
