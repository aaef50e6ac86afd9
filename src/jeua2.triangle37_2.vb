' Handles the mouse release on the triangle37_2 piece in Panel1. The right button swaps it for
' triangle37_3; any other button tries three ways to attach it to a piece already placed: just
' right of it, then just left of it, then just below it. A spot is kept when the neighbour's side
' colour, looked up through couleur_triangle, fits, and each touching side's number is fetched
' through chiffrage into the chiffre fields. The piece is then disabled, overlaps are rejected and
' a new calculseul window is filled with one to three operations built from touching numbers. A
' rejected drop sends the piece back to triangle37_1's spot; a kept one increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Works only through shared form fields: the tr* flags record which neighbours touched,
    ''' couleur1 and chiffre carry lookup names into couleur_triangle and chiffrage, and couleur,
    ''' chiffred, chiffreg and chiffreb are read back right after those calls. Each of the three
    ''' attempts runs only if the earlier ones placed nothing.
    ''' </summary>
    Private Sub triangle37_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_2.MouseUpEvent
        ' The right button swaps this piece for triangle37_3 and brings that piece to the front; the
        ' placement logic below does not run for triangle37_2.
        If e.button = 2 Then
            triangle37_2.Visible = False
            triangle37_3.Visible = True
            triangle37_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a button value other than 1 or 2 still runs the
        ' placement logic but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags must start at 0 on every release, because later blocks choose an attempt
        ' and fill or blank rows of the calculation window purely from them. The g flag tells
        ' whether that attempt snapped the piece, while d and h tell whether a second and third
        ' neighbour touched it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's three sides. Every row of the calculation window pairs one
        ' of them with the number on the neighbour side that touches it.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 7
        ' emplacement à gauche
        For a = 1 To 61
            ' Placed pieces are found by building each candidate name, a from 1 to 61 and odd
            ' suffixes 1, 3 and 5, then scanning Panel1.Controls for that name. A name with no
            ' matching control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The height test
                        ' allows a snap only while the dropped piece's top is more than one
                        ' triangle1_1 height above socle1's top; lower drops fall through to the
                        ' return at the end.
                        If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8 letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' final letter picks the side of the placed piece that would touch
                            ' this one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes its input from couleur1, and the value it
                            ' leaves in couleur is what the test below reads.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels both ways of the spot 30 pixels
                            ' right of the placed piece. With ctrl.Left 100 the target is 130: a
                            ' Left of 138 differs by 8 and snaps, while 145 differs by 15 and is
                            ' ignored.
                            If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left + 30) <= 10 And triangle37_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 2 fits a "d" side and 4 is accepted on every side; the
                                ' "g" checks take 3 or 4 and the "b" checks take 1 or 4.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the same name through chiffre, and the
                                    ' number for a "d" side is then taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap checks that follow use exact equality, so an
                                    ' unsnapped position would never match them.
                                    triangle37_2.Top = ctrl.Top
                                    triangle37_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so it is found by other
                                    ' pieces' scans and can no longer be dragged as a free piece.
                                    triangle37_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour returns the piece to triangle37_1's position
                                    ' and leaves at once, so no other attempt runs, no calculation
                                    ' window opens and the counter stays unchanged.
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Neighbour checks run only after a snap, because they compare against the exact snapped
        ' coordinates.
        If trg1 = 1 Then
            ' emplacement à droite
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the placed piece sits to the right, so its "g" side faces
                                ' this piece and its colour must be 3 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match: the control must sit 30 pixels right of the snapped
                                ' piece on the same row.
                                If triangle37_2.Left + 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second row of the calculation window,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap disabled the piece, so it is re-enabled here to
                                        ' make it movable again after being sent back.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels above at the same Left; with the piece
        ' snapped at Top 200, a control at Top 147 qualifies. Its "b" side must be colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for the third row of the calculation window, paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against placed controls with even suffixes 2, 4 and 6. It runs even when
        ' no snap happened, and any exact overlap sends the piece back and ends the handler before
        ' the window or counter.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' triangle37_2 is disabled after a snap and also carries an even
                            ' suffix.
                            If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                triangle37_2.Enabled = True
                                triangle37_2.Top = triangle37_1.Top
                                triangle37_2.Left = triangle37_1.Left
                                triangle37_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the calculation window only after a snap survived the colour and overlap checks.
        If trg1 = 1 Then
            ' A new calculseul instance is created on each accepted drop and shown before its
            ' fields are filled; Show does not block, so the handler carries on filling it.
            Dim calculgauche As New calculseul
            calculgauche.Show()
            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division;
            ' another value leaves row 1's operands and sign untouched.
            If operation = 1 Then
                calculgauche.chiffre1.Text = chiffre2d
                calculgauche.chiffre2.Text = chiffre1g
                calculgauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is not negative; with
                ' chiffre2d 3 and chiffre1g 1 the row reads 3 - 1, and with chiffre2d 0 it reads 1
                ' - 0.
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer and Int(2 * Rnd() + 1) yields 1 or 2, since Rnd
                ' is below 1: Rnd 0.7 gives 2.4, then 2, swapping the factor order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculgauche.chiffre1.Text = chiffre2d
                    calculgauche.chiffre2.Text = chiffre1g
                Else
                    calculgauche.chiffre1.Text = chiffre1g
                    calculgauche.chiffre2.Text = chiffre2d
                End If
                calculgauche.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour touched this piece.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre3.Text = chiffre3g
                    calculgauche.chiffre4.Text = chiffre1d
                    calculgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculgauche.chiffre3.Text = chiffre3g
                        calculgauche.chiffre4.Text = chiffre1d
                    Else
                        calculgauche.chiffre3.Text = chiffre1d
                        calculgauche.chiffre4.Text = chiffre3g
                    End If
                    calculgauche.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece above touched this piece.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculgauche.chiffre5.Text = chiffre4b
                    calculgauche.chiffre6.Text = chiffre1h
                    calculgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                    Else
                        calculgauche.chiffre5.Text = chiffre1h
                        calculgauche.chiffre6.Text = chiffre4b
                    End If
                    calculgauche.signe3.Text = ":"
                End If
            End If
            ' Unused rows show "/" and their answer field is disabled, so only the rows that match
            ' real contacts can be answered.
            If trd1 = 0 Then
                calculgauche.chiffre3.Text = "/"
                calculgauche.chiffre4.Text = "/"
                calculgauche.resultat2.Text = "/"
                calculgauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculgauche.chiffre5.Text = "/"
                calculgauche.chiffre6.Text = "/"
                calculgauche.resultat3.Text = "/"
                calculgauche.resultat3.Enabled = False
            End If
            ' With only row 1 active the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculgauche.total.Text = "/"
                calculgauche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operands get a "nombrechiffre x" prefix
            ' label; rows left as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculgauche.m1.Text = nombrechiffre & " x"
                calculgauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculgauche.m3.Text = nombrechiffre & " x"
                    calculgauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculgauche.m5.Text = nombrechiffre & " x"
                    calculgauche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap: this piece goes to the left of
        ' a placed piece.
        If trg1 = 0 Then
            ' emplacement à gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece is to the right now, so its "g" side must be
                                ' colour 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target spot is 30 pixels left of the placed piece, within 10
                                ' pixels both ways: with ctrl.Left 100 a Left of 65 differs by -5
                                ' and snaps.
                                If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left - 30) <= 10 And triangle37_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_2.Top = ctrl.Top
                                        triangle37_2.Left = ctrl.Left - 30
                                        triangle37_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 in this handler only on this branch.
                                        gauche = 1
                                    Else
                                        ' Sent back without re-enabling, since a rejected colour
                                        ' here leaves the piece where the drop put it.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The "emplacement à droite" label is kept, but this check looks 30 pixels to the left
            ' of the snapped piece, whose "d" side faces it and must be 2 or 4.
            If trg2 = 1 Then
                ' emplacement à droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Row 2 pairs this value with chiffre1g, the side
                                            ' facing left.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check as the first attempt: a placed piece exactly 53 pixels above, with a "b"
            ' side of colour 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first attempt, repeated after this attempt's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Same window layout as the first attempt, with row 1 pairing the placed piece's "g"
            ' number with chiffre1d.
            If trg2 = 1 Then
                ' verif calcul
                Dim calculgauche As New calculseul
                calculgauche.Show()
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = ":"
                End If

                ' Row 2 comes from the left-hand neighbour found above.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the piece above; chiffre4b is shared with the first attempt but
                ' rewritten whenever trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                        calculgauche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If
                        calculgauche.signe3.Text = ":"
                    End If
                End If
                ' Blank and disable rows that no neighbour supplied, as in the first attempt.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as the first attempt.
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached when neither earlier attempt snapped: this piece goes directly
        ' below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            ' emplacement à gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece is above, so its "b" side faces this piece and
                                ' must be colour 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Target spot is 53 pixels below at the same Left, within 10
                                ' pixels both ways: with ctrl.Top 100, a Top of 160 gives 160 -
                                ' 100 - 53 = 7 and snaps.
                                If triangle37_2.Top - ctrl.Top - 53 <= 10 And triangle37_2.Top - ctrl.Top - 53 >= -10 And (triangle37_2.Left - ctrl.Left <= 10 And triangle37_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly 53 pixels below so the exact-equality side
                                        ' checks that follow can match.
                                        triangle37_2.Top = ctrl.Top + 53
                                        triangle37_2.Left = ctrl.Left
                                        triangle37_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A placed piece 30 pixels to the left must show a "d" side of colour 2 or 4.
            If trg3 = 1 Then
                ' emplacement à droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' trd3 fills row 2, paired with chiffre1g.
                                            trd3 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third check looks 30 pixels right for a "g" side of 3 or 4, not above; its
            ' number goes to chiffre4g and row 3, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_2.Left + 30 = ctrl3.Left And triangle37_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as the other two attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the number of the piece above with chiffre1h, the side facing up.
            If trg3 = 1 Then
                Dim calculgauche As New calculseul
                calculgauche.Show()
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2b
                    calculgauche.chiffre2.Text = chiffre1h
                    calculgauche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculgauche.chiffre1.Text = chiffre2b
                        calculgauche.chiffre2.Text = chiffre1h
                    Else
                        calculgauche.chiffre1.Text = chiffre1h
                        calculgauche.chiffre2.Text = chiffre2b
                    End If
                    calculgauche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2b
                        calculgauche.chiffre2.Text = chiffre1h
                    Else
                        calculgauche.chiffre1.Text = chiffre1h
                        calculgauche.chiffre2.Text = chiffre2b
                    End If
                    calculgauche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculgauche.chiffre1.Text = chiffre2b
                        calculgauche.chiffre2.Text = chiffre1h
                    Else
                        calculgauche.chiffre1.Text = chiffre1h
                        calculgauche.chiffre2.Text = chiffre2b
                    End If
                    calculgauche.signe1.Text = ":"
                End If

                ' Row 2 comes from the left-hand neighbour, as in the second attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4g and chiffre1d because this attempt's third neighbour lies
                ' to the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4g
                        calculgauche.chiffre6.Text = chiffre1d
                        calculgauche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculgauche.chiffre5.Text = chiffre4g
                            calculgauche.chiffre6.Text = chiffre1d
                        Else
                            calculgauche.chiffre5.Text = chiffre1d
                            calculgauche.chiffre6.Text = chiffre4g
                        End If
                        calculgauche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4g
                            calculgauche.chiffre6.Text = chiffre1d
                        Else
                            calculgauche.chiffre5.Text = chiffre1d
                            calculgauche.chiffre6.Text = chiffre4g
                        End If
                        calculgauche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculgauche.chiffre5.Text = chiffre4g
                            calculgauche.chiffre6.Text = chiffre1d
                        Else
                            calculgauche.chiffre5.Text = chiffre1d
                            calculgauche.chiffre6.Text = chiffre4g
                        End If
                        calculgauche.signe3.Text = ":"
                    End If
                End If
                ' Blank and disable rows that no neighbour supplied, as in the other attempts.
                If trd3 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as the other attempts.
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, whether through a far drop, a drop too close to socle1 or no
        ' disabled control nearby, so the piece returns to triangle37_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_2.Top = triangle37_1.Top
            triangle37_2.Left = triangle37_1.Left
        End If
        ' Reached only if no rejection exited earlier, so the count rises once per accepted drop,
        ' at most once per release.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
