' Reacts to a mouse release over the draggable piece triangle11_4 on Panel1. A right click swaps
' it for triangle11_5; any other release tries to dock it against triangles already placed, which
' are the disabled ones. Up to three placements are tried in turn: beside a neighbour on one side,
' beside a neighbour on the other side, then below a neighbour. Each check first sets the shared
' string couleur1 or chiffre and then calls couleur_triangle or chiffrage, reading the result back
' from couleur or from chiffreg, chiffred or chiffreb, so each key must be set before its call. A
' successful dock opens a calculseul form with up to three operations that pair the piece's fixed
' edge numbers with its neighbours' numbers, and it increments the placed-piece counter; a
' rejected contact sends the piece back to triangle11_1's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' One release ends in one of these ways. A right click swaps the piece. Otherwise at most one
    ''' of three placement attempts succeeds and opens a form. Or a rule fails and an Exit Sub
    ''' returns with the piece at triangle11_1's position. Or no neighbour is found and the end of
    ''' the method sends it back. Every Exit Sub skips the counter update at the bottom.
    ''' </summary>
    Private Sub triangle11_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_4.MouseUpEvent
        ' Button value 2 is the right button in this control's event. The piece is only replaced
        ' on screen by triangle11_5, so no docking or counting happens for that release.
        If e.button = 2 Then
            Me.triangle11_4.Visible = False
            Me.triangle11_5.Visible = True
            triangle11_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button except 2 leaves it unchanged but
        ' still runs the docking code below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These nine flags are class fields, so they are zeroed here to keep an earlier drop from
        ' leaking into this one. trgN marks the primary contact of attempt N; trdN and trhN mark
        ' the extra side and vertical contacts found afterwards in that same attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed edge numbers of this piece, each paired with a neighbour's number on the
        ' calculseul form. For example, with operation 1 and a first-attempt neighbour value of 3,
        ' row one reads 3 + 8.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5


        ' First attempt: find a placed triangle that the piece can sit beside, 30 pixels further
        ' right, against that triangle's d edge. Only odd second indices 1, 3 and 5 are scanned,
        ' over names triangle1_x through triangle61_x.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b


                ' Panel1.Controls is searched in full for each generated name, so each name costs
                ' one pass over every control; a name with no matching control simply matches
                ' nothing.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Disabled marks a triangle that is already fixed. The height test allows
                        ' docking only while the piece's top is more than one triangle1_1 height
                        ' above socle1's top; otherwise no neighbour counts in this attempt.
                        If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 skips the eight letters of "triangle" and keeps
                            ' the index part, so triangle7_3 gives couleur1 = coul7_3d.
                            ' couleur_triangle runs before the distance test, so couleur belongs
                            ' to the current ctrl when it is read below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap window: the piece must be within 10 pixels, both ways, of
                            ' (ctrl.Left + 30, ctrl.Top). For example, a neighbour at Left 100,
                            ' Top 200 and a drop at Left 137, Top 195 give differences of 7 and
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left + 30) <= 10 And triangle11_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only couleur 3 or 4 accepts this contact. Any other value
                                ' rejects the drop at once, even if another neighbour could have
                                ' matched.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1 before chiffrage runs,
                                    ' and the neighbour's number is read back from chiffred
                                    ' straight away because that field is reused by later checks.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping copies the exact grid position, which the
                                    ' exact-equality checks that follow depend on. Disabling marks
                                    ' the piece as placed, and later rejection paths set Enabled
                                    ' back to True to undo it.
                                    triangle11_4.Top = ctrl.Top
                                    triangle11_4.Left = ctrl.Left + 30
                                    triangle11_4.Enabled = False

                                    trg1 = 1


                                Else
                                    ' The piece was not yet disabled on this path, so restoring
                                    ' its position to triangle11_1's is enough.
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' Side check of attempt 1, run only after the piece has snapped. A placed triangle exactly
        ' 30 pixels to the right at the same Top must present a g edge that couleur 1 or 4
        ' accepts. Exact equality works here because the piece now sits on the grid.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Suffix g selects the neighbour edge checked in this pass, the
                                ' mirror of the d edge used in the first scan.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle11_4.Left + 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()


                                        ' chiffre3g feeds row two of the form against chiffre1d,
                                        ' and trd1 switches that row on.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else

                                        ' A mismatch on this side undoes the whole drop. The
                                        ' position goes back to triangle11_1's and Enabled is
                                        ' restored, because the first scan had disabled the piece.
                                        ' The counter is not incremented.
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True

                                        Exit Sub
                                    End If


                                End If
                            End If


                        End If
                    Next

                Next



            Next

        End If


        ' Vertical check of attempt 1. A placed triangle exactly 53 pixels higher at the same Left
        ' must expose a b edge that couleur 2 or 4 accepts; its number goes into chiffre4b for row
        ' three, paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' 53 is the vertical step between rows throughout this method, as
                                ' 30 is the horizontal step between neighbours.
                                If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()


                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        ' Same undo as for the side mismatch: the piece is freed
                                        ' and moved back, and the counter is skipped.
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True

                                        Exit Sub


                                    End If
                                End If
                            End If


                        End If
                    Next

                Next


            Next


        End If


        ' Overlap guard, run whether or not attempt 1 matched. If a placed triangle with an even
        ' second index (2, 4 or 6) sits at exactly the piece's Top and Left, the piece is freed
        ' and sent back. The name test stops the piece from matching itself, since triangle11_4 is
        ' one of the scanned names.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then

                                triangle11_4.Enabled = True
                                triangle11_4.Top = triangle11_1.Top
                                triangle11_4.Left = triangle11_1.Left
                                triangle11_4.Enabled = True

                                Exit Sub


                            End If
                        End If


                    End If
                Next

            Next


        Next


        ' A successful primary contact opens a new calculseul. Row one always holds this attempt's
        ' primary neighbour number, chiffre2d, against chiffre1g.
        If trg1 = 1 Then


            Dim seul2 As New calculseul()
            seul2.Show()
            ' Timer2 and valide are switched on together with the form on every successful drop,
            ' in all three attempts.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. For 2 and 4 the larger
            ' number comes first, so chiffre2d = 3 and chiffre1g = 8 give 8 - 3, not 3 - 8. On a
            ' tie the Else branch puts chiffre1g first, which shows the same values. Any other
            ' value leaves the row's labels as calculseul created them.
            If operation = 1 Then
                seul2.chiffre1.Text = chiffre2d
                seul2.chiffre2.Text = chiffre1g

                seul2.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    seul2.chiffre1.Text = chiffre2d
                    seul2.chiffre2.Text = chiffre1g

                Else
                    seul2.chiffre1.Text = chiffre1g
                    seul2.chiffre2.Text = chiffre2d

                End If

                seul2.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd is in [0, 1), Int(2 * Rnd() +
                ' 1) gives 1 or 2, which picks the operand order for the product at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    seul2.chiffre1.Text = chiffre2d
                    seul2.chiffre2.Text = chiffre1g

                Else
                    seul2.chiffre1.Text = chiffre1g
                    seul2.chiffre2.Text = chiffre2d
                End If


                seul2.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    seul2.chiffre1.Text = chiffre2d
                    seul2.chiffre2.Text = chiffre1g

                Else
                    seul2.chiffre1.Text = chiffre1g
                    seul2.chiffre2.Text = chiffre2d

                End If

                seul2.signe1.Text = ":"

            End If


            '   2ème opération


            If trd1 = 1 Then

                ' Row two pairs the right neighbour's chiffre3g with chiffre1d, with the same
                ' ordering rules as row one.
                If operation = 1 Then
                    seul2.chiffre3.Text = chiffre3g
                    seul2.chiffre4.Text = chiffre1d

                    seul2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul2.chiffre3.Text = chiffre3g
                        seul2.chiffre4.Text = chiffre1d

                    Else
                        seul2.chiffre3.Text = chiffre1d
                        seul2.chiffre4.Text = chiffre3g

                    End If

                    seul2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Operand order is drawn separately for each row, so rows can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul2.chiffre3.Text = chiffre3g
                        seul2.chiffre4.Text = chiffre1d

                    Else
                        seul2.chiffre3.Text = chiffre1d
                        seul2.chiffre4.Text = chiffre3g

                    End If


                    seul2.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        seul2.chiffre3.Text = chiffre3g
                        seul2.chiffre4.Text = chiffre1d

                    Else
                        seul2.chiffre3.Text = chiffre1d
                        seul2.chiffre4.Text = chiffre3g

                    End If

                    seul2.signe2.Text = ":"

                End If
            End If

            ' 3ème opération

            If trh1 = 1 Then

                ' Row three pairs the upper neighbour's chiffre4b with chiffre1h.
                If operation = 1 Then
                    seul2.chiffre5.Text = chiffre4b
                    seul2.chiffre6.Text = chiffre1h

                    seul2.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h
                    Else
                        seul2.chiffre5.Text = chiffre1h
                        seul2.chiffre6.Text = chiffre4b
                    End If
                    seul2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h
                    Else
                        seul2.chiffre5.Text = chiffre1h
                        seul2.chiffre6.Text = chiffre4b
                    End If


                    seul2.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h

                    Else
                        seul2.chiffre5.Text = chiffre1h
                        seul2.chiffre6.Text = chiffre4b
                    End If


                    seul2.signe3.Text = ":"

                End If


            End If


            ' A row without a contact shows "/" and its result box is disabled, so answers are
            ' only requested for rows that exist. When both extra rows are missing, the total box
            ' is disabled as well.
            If trd1 = 0 Then

                seul2.chiffre3.Text = "/"
                seul2.chiffre4.Text = "/"
                seul2.resultat2.Text = "/"
                seul2.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                seul2.chiffre5.Text = "/"
                seul2.chiffre6.Text = "/"
                seul2.resultat3.Text = "/"
                seul2.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                seul2.total.Text = "/"
                seul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row gets the prefix
            ' "<nombrechiffre> x". For example, nombrechiffre 3 shows "3 x" before each number.
            ' Rows without a contact keep their labels.
            If chiffremultiple = 1 Then
                seul2.m1.Text = nombrechiffre & " x"
                seul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul2.m3.Text = nombrechiffre & " x"
                    seul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul2.m5.Text = nombrechiffre & " x"
                    seul2.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Second attempt, run only when the first found no neighbour. The piece must now sit 30
        ' pixels to the left of a placed triangle, against that triangle's g edge, which couleur 1
        ' or 4 accepts.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The window is the same 10 pixels, around (ctrl.Left - 30,
                                ' ctrl.Top). For example, a neighbour at Left 100, Top 200 and a
                                ' drop at Left 64, Top 208 give -6 and 8, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left - 30) <= 10 And triangle11_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g feeds row one against chiffre1d. gauche is set
                                        ' to 1 only here, and this method never clears it.
                                        chiffre2g = chiffreg
                                        triangle11_4.Top = ctrl.Top
                                        triangle11_4.Left = ctrl.Left - 30
                                        triangle11_4.Enabled = False


                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next

            Next

            ' Side check that mirrors attempt 1. The neighbour exactly 30 pixels to the left must
            ' offer a d edge, which couleur 3 or 4 accepts; its number becomes chiffre3d and pairs
            ' with chiffre1g in row two.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If


                            End If
                        Next

                    Next


                Next

            End If


            ' The vertical check is the same as in attempt 1, but it writes chiffre4b and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()


                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next

                    Next

                Next


            End If

            ' The overlap guard is repeated for the position this attempt may have snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then

                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True

                                    Exit Sub


                                End If
                            End If

                        End If
                    Next

                Next

            Next

            If trg2 = 1 Then

                ' Attempts 2 and 3 only run when the earlier ones found nothing, so at most one
                ' calculseul is created per drop. Here row one pairs chiffre2g with chiffre1d.
                Dim seul2 As New calculseul()
                seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    seul2.chiffre1.Text = chiffre2g
                    seul2.chiffre2.Text = chiffre1d

                    seul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger operand first, as in attempt 1, so a subtraction or division never
                    ' starts with the smaller number.
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d

                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g

                    End If

                    seul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d

                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If


                    seul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d

                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g

                    End If

                    seul2.signe1.Text = ":"

                End If


                '   2ème opération


                If trd2 = 1 Then

                    ' Row two uses the left neighbour's chiffre3d against chiffre1g.
                    If operation = 1 Then
                        seul2.chiffre3.Text = chiffre3d
                        seul2.chiffre4.Text = chiffre1g

                        seul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If

                        seul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If


                        seul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If

                        seul2.signe2.Text = ":"

                    End If
                End If

                ' 3ème opération

                If trh2 = 1 Then

                    ' Row three is again the upper neighbour's chiffre4b against chiffre1h.
                    If operation = 1 Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h

                        seul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If


                        seul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h

                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If


                        seul2.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then

                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, run only when neither side contact worked. The piece must sit directly
        ' below a placed triangle, against that triangle's b edge, which couleur 2 or 4 accepts.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The target is 53 pixels lower at the same Left, within 10 pixels
                                ' each way. For example, a neighbour at Top 200, Left 100 and a
                                ' drop at Top 258, Left 95 give 258 - 200 - 53 = 5 and -5, so the
                                ' piece snaps to Top 253, Left 100.
                                If triangle11_4.Top - ctrl.Top - 53 <= 10 And triangle11_4.Top - ctrl.Top - 53 >= -10 And triangle11_4.Left - ctrl.Left <= 10 And triangle11_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre2b feeds row one against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle11_4.Top = ctrl.Top + 53
                                        triangle11_4.Left = ctrl.Left
                                        triangle11_4.Enabled = False


                                        trg3 = 1

                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next

            Next

            ' Once the piece is snapped below, both sides are checked exactly: first the left
            ' neighbour's d edge into chiffre3d, then the right neighbour's g edge into chiffre4g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If


                            End If
                        Next

                    Next


                Next

            End If


            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' The right neighbour at Left + 30 must offer a g edge, which
                                    ' couleur 1 or 4 accepts. There is no vertical check in this
                                    ' attempt, because the upper side is already the primary
                                    ' contact.
                                    If triangle11_4.Left + 30 = ctrl3.Left And triangle11_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()


                                            ' Here the right neighbour fills row three, paired
                                            ' with chiffre1d, where the other attempts put the
                                            ' upper neighbour in row three.
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next

                    Next

                Next


            End If

            ' Overlap guard for the position chosen by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then

                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True

                                    Exit Sub


                                End If
                            End If

                        End If
                    Next

                Next

            Next

            If trg3 = 1 Then

                Dim seul2 As New calculseul()
                seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' Row one pairs the upper neighbour's chiffre2b with chiffre1h.
                    seul2.chiffre1.Text = chiffre2b
                    seul2.chiffre2.Text = chiffre1h

                    seul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        seul2.chiffre1.Text = chiffre2b
                        seul2.chiffre2.Text = chiffre1h

                    Else
                        seul2.chiffre1.Text = chiffre1h
                        seul2.chiffre2.Text = chiffre2b

                    End If

                    seul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        seul2.chiffre1.Text = chiffre2b
                        seul2.chiffre2.Text = chiffre1h

                    Else
                        seul2.chiffre1.Text = chiffre1h
                        seul2.chiffre2.Text = chiffre2b
                    End If


                    seul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        seul2.chiffre1.Text = chiffre2b
                        seul2.chiffre2.Text = chiffre1h

                    Else
                        seul2.chiffre1.Text = chiffre1h
                        seul2.chiffre2.Text = chiffre2b

                    End If

                    seul2.signe1.Text = ":"

                End If


                '   2ème opération


                If trd3 = 1 Then

                    ' Row two uses chiffre3d against chiffre1g, with the same rules per operation.
                    If operation = 1 Then
                        seul2.chiffre3.Text = chiffre3d
                        seul2.chiffre4.Text = chiffre1g

                        seul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If

                        seul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If


                        seul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g

                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d

                        End If

                        seul2.signe2.Text = ":"

                    End If
                End If

                ' 3ème opération

                If trh3 = 1 Then

                    ' Row three uses chiffre4g against chiffre1d.
                    If operation = 1 Then
                        seul2.chiffre5.Text = chiffre4g
                        seul2.chiffre6.Text = chiffre1d

                        seul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul2.chiffre5.Text = chiffre4g
                            seul2.chiffre6.Text = chiffre1d
                        Else
                            seul2.chiffre5.Text = chiffre1d
                            seul2.chiffre6.Text = chiffre4g
                        End If
                        seul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            seul2.chiffre5.Text = chiffre4g
                            seul2.chiffre6.Text = chiffre1d
                        Else
                            seul2.chiffre5.Text = chiffre1d
                            seul2.chiffre6.Text = chiffre4g
                        End If


                        seul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            seul2.chiffre5.Text = chiffre4g
                            seul2.chiffre6.Text = chiffre1d

                        Else
                            seul2.chiffre5.Text = chiffre1d
                            seul2.chiffre6.Text = chiffre4g
                        End If


                        seul2.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then

                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' No attempt matched, so the piece goes back to triangle11_1's position. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_4.Top = triangle11_1.Top
            triangle11_4.Left = triangle11_1.Left
        End If

        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' have already left through Exit Sub and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
