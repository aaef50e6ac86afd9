' Handles the release of the tile triangle53_1 on Panel1. A left release tries to lock it next to
' an already placed (disabled) even-numbered tile and, if the couleur checks pass, opens a
' calculseul form filled with number pairs. Three anchor searches run in a fixed order: placed
' tile to the left, then to the right, then below, and each runs only if the earlier ones found
' nothing. Each search snaps the tile, checks further neighbours at exact offsets, then rejects
' the spot if a placed odd-numbered tile already sits there. Lookups go through form-level fields:
' couleur1 or chiffre is set to a name built from the control's suffix just before
' couleur_triangle or chiffrage is called, and couleur or chiffred, chiffreg, chiffreh are read
' right after. Any failed check returns the tile to triangle53_2's position and leaves early;
' success keeps it disabled, starts Timer2, sets valide to "1" and raises compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle53_1 and decides, from the tile's current
    ''' Top and Left, whether it stays placed. The outcome is held in the trg, trd and trh flags, in
    ''' the chiffre fields copied from neighbours, and in whether the tile ends up disabled or back
    ''' at triangle53_2's position.
    ''' </summary>
    Private Sub triangle53_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_1.MouseUpEvent

        ' The right button hides this tile and brings triangle53_2 to the front. The placement
        ' checks below do not run for triangle53_1.
        If e.button = 2 Then

            triangle53_1.Visible = False
            triangle53_2.Visible = True
            triangle53_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any button other than 1 or 2 still goes through
        ' the placement checks below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release because they are form-level. trg1, trg2 and
        ' trg3 record which anchor succeeded, and the matching trd and trh flags record whether a
        ' side or lower neighbour also matched; stale values from an earlier drop would otherwise
        ' fill rows of the calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own three numbers are fixed here, so every calculation opened by this handler
        ' pairs a neighbour's number with 1, 1 or 4.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 4

        ' First anchor search. Each name triangleA_B, with A from 1 to 61 and B in 2, 4, 6, is
        ' built and then looked up by scanning all of Panel1.Controls, so names with no control
        ' never match. The loop is not left after a hit, so a later matching control can overwrite
        ' the values and position set by an earlier one.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                Dim controls = Panel1.Controls
                For Each ctrl In controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed anchors, and only those whose Top
                        ' is above socle1.Top minus triangle1_1.Height. With socle1.Top at 500 and
                        ' a height of 50, an anchor at Top 440 is considered and one at 460 is
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 becomes coul12_4d; the length of 12 just takes the rest
                            ' of the string. couleur is read only after couleur_triangle has run
                            ' with this couleur1 set.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snaps with a tolerance of 10 pixels each way around a point 30
                            ' pixels right of the anchor. For an anchor at Left 200, Top 100, a
                            ' drop at Left 236, Top 95 passes (236 - 230 = 6, 95 - 100 = -5),
                            ' while Left 242 fails.
                            If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And triangle53_1.Left - (ctrl.Left + 30) <= 10 And triangle53_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 is accepted for this anchor. Another
                                ' value sends the tile back and ends the handler before any flag
                                ' can reach the counter or the calculation form.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built the same way as couleur1 so chiffrage works
                                    ' on this anchor, and chiffred is copied into chiffre2d, the
                                    ' value later shown opposite chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the offset so the neighbour
                                    ' checks that follow can compare positions with plain
                                    ' equality.
                                    triangle53_1.Top = ctrl.Top
                                    triangle53_1.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed; the failure paths after
                                    ' this point set Enabled back to True before returning the
                                    ' tile.
                                    triangle53_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Sends the tile back to where triangle53_2 sits and leaves
                                    ' without counting it.
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, looks for a placed even-numbered tile exactly 30 pixels to the
        ' right at the same Top; no socle1 limit applies here. A match with couleur 3 or 4 fills
        ' chiffre3g for the second row, and any other couleur undoes the placement.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    Dim controls = Panel1.Controls
                    For Each ctrl2 In controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_1.Left + 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the anchor step
                                        ' disabled the tile.
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Checks for a placed even-numbered tile exactly 53 pixels below at the same Left; for a
        ' tile snapped to Top 100, that means a control at Top 153. Only couleur 1 or 4 is
        ' accepted, and its value goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    Dim controls = Panel1.Controls
                    For Each ctrl3 In controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Runs whether or not an anchor was found. If any disabled odd-numbered tile other than
        ' triangle53_1 sits at exactly the same Top and Left, the slot is taken and the tile is
        ' returned. Neighbour flags may already be set by then, but leaving here skips the
        ' calculation and the counter.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                Dim controls = Panel1.Controls
                For Each ctrl4 In controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle53_1 is itself in the
                            ' scanned range (h = 53, i = 1) and was just disabled, so it would
                            ' otherwise always match itself.
                            If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then

                                triangle53_1.Enabled = True
                                triangle53_1.Top = triangle53_2.Top
                                triangle53_1.Left = triangle53_2.Left
                                triangle53_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is opened on every successful placement. Its first row holds the
        ' anchor pair, and the second and third rows are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calcul4 As New calculseul
            calcul4.Show()
            ' Timer2 is started and valide is set to "1" as soon as the form opens, before its
            ' labels are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. 1 keeps the neighbour's number first, 2 and 4 put the
            ' larger number first, and 3 chooses the order at random; any other value leaves the
            ' row's labels unset.
            If operation = 1 Then
                calcul4.chiffre1.Text = chiffre2d
                calcul4.chiffre2.Text = chiffre1g
                calcul4.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The strict comparison sends equal numbers to the Else branch: with chiffre2d 1
                ' and chiffre1g 1 the row reads 1 - 1 either way, and with chiffre2d 3 it reads 3
                ' - 1.
                If chiffre2d > chiffre1g Then
                    calcul4.chiffre1.Text = chiffre2d
                    calcul4.chiffre2.Text = chiffre1g
                Else
                    calcul4.chiffre1.Text = chiffre1g
                    calcul4.chiffre2.Text = chiffre2d
                End If

                calcul4.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd gives a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int turns it into 1 or 2, each about half the
                ' time.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul4.chiffre1.Text = chiffre2d
                    calcul4.chiffre2.Text = chiffre1g
                Else
                    calcul4.chiffre1.Text = chiffre1g
                    calcul4.chiffre2.Text = chiffre2d
                End If


                calcul4.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the first label is
                ' never the smaller value.
                If chiffre2d > chiffre1g Then
                    calcul4.chiffre1.Text = chiffre2d
                    calcul4.chiffre2.Text = chiffre1g
                Else
                    calcul4.chiffre1.Text = chiffre1g
                    calcul4.chiffre2.Text = chiffre2d
                End If


                calcul4.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with the tile's chiffre1d,
            ' using the same ordering rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul4.chiffre3.Text = chiffre3g
                    calcul4.chiffre4.Text = chiffre1d
                    calcul4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul4.chiffre3.Text = chiffre3g
                        calcul4.chiffre4.Text = chiffre1d
                    Else
                        calcul4.chiffre3.Text = chiffre1d
                        calcul4.chiffre4.Text = chiffre3g
                    End If

                    calcul4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre3.Text = chiffre3g
                        calcul4.chiffre4.Text = chiffre1d
                    Else
                        calcul4.chiffre3.Text = chiffre1d
                        calcul4.chiffre4.Text = chiffre3g
                    End If
                    calcul4.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul4.chiffre3.Text = chiffre3g
                        calcul4.chiffre4.Text = chiffre1d
                    Else
                        calcul4.chiffre3.Text = chiffre1d
                        calcul4.chiffre4.Text = chiffre3g
                    End If
                    calcul4.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with the tile's chiffre1b; with
            ' operation 2 and chiffre4h 2 it shows 4 - 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul4.chiffre5.Text = chiffre4h
                    calcul4.chiffre6.Text = chiffre1b
                    calcul4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                    Else
                        calcul4.chiffre5.Text = chiffre1b
                        calcul4.chiffre6.Text = chiffre4h
                    End If

                    calcul4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                    Else
                        calcul4.chiffre5.Text = chiffre1b
                        calcul4.chiffre6.Text = chiffre4h
                    End If


                    calcul4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                    Else
                        calcul4.chiffre5.Text = chiffre1b
                        calcul4.chiffre6.Text = chiffre4h
                    End If


                    calcul4.signe3.Text = ":"
                End If
            End If


            ' Rows with no matched neighbour are filled with "/" and their result boxes disabled
            ' so they cannot be answered.
            If trd1 = 0 Then
                calcul4.chiffre3.Text = "/"
                calcul4.chiffre4.Text = "/"
                calcul4.resultat2.Text = "/"
                calcul4.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul4.chiffre5.Text = "/"
                calcul4.chiffre6.Text = "/"
                calcul4.resultat3.Text = "/"
                calcul4.resultat3.Enabled = False
            End If

            ' When neither extra row applies, the total box is blanked and disabled as well,
            ' leaving only the first row to answer.
            If trd1 = 0 And trh1 = 0 Then

                calcul4.total.Text = "/"
                calcul4.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; rows marked "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                calcul4.m1.Text = nombrechiffre & " x"
                calcul4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul4.m3.Text = nombrechiffre & " x"
                    calcul4.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul4.m5.Text = nombrechiffre & " x"
                    calcul4.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second anchor search, tried only when the first found nothing: the tile must sit about
        ' 30 pixels to the left of a placed even-numbered tile, with the same 10-pixel tolerance
        ' and socle1 limit.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    Dim controls = Panel1.Controls
                    For Each ctrl In controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Left 200, Top 100, the target is Left 170; a
                                ' drop at Left 164 passes (164 - 170 = -6), and one at Left 158
                                ' fails.
                                If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And triangle53_1.Left - (ctrl.Left - 30) <= 10 And triangle53_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor is read with the g suffix, and only couleur
                                    ' 3 or 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_1.Top = ctrl.Top
                                        triangle53_1.Left = ctrl.Left - 30
                                        triangle53_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this branch of the handler.
                                        gauche = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed even-numbered tile exactly 30 pixels to the left, read with the d
            ' suffix and accepting couleur 1 to 4; its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        Dim controls = Panel1.Controls
                        For Each ctrl2 In controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same lower-neighbour test as in the first search: exact offset 53, couleur 1 or 4,
            ' value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        Dim controls = Panel1.Controls
                        For Each ctrl3 In controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupied-slot test as in the first search, applied to the position set by the
            ' second search.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    Dim controls = Panel1.Controls
                    For Each ctrl4 In controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then

                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pairs are mirrored compared with the first search: the anchor's chiffre2g goes
            ' with chiffre1d, and the left neighbour's chiffre3d goes with chiffre1g.
            If trg2 = 1 Then
                Dim calcul4 As New calculseul
                calcul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2g
                    calcul4.chiffre2.Text = chiffre1d
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If

                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If


                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If


                    calcul4.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If

                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If

                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If


                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If


                        calcul4.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third anchor search, tried only when neither side search succeeded: the tile must sit
        ' about 53 pixels above a placed even-numbered tile, read with the h suffix and accepting
        ' couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    Dim controls = Panel1.Controls
                    For Each ctrl In controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the test zero when the tile is exactly 53 above
                                ' the anchor. For an anchor at Top 300 and Left 200, any Top from
                                ' 237 to 257 with Left 190 to 210 passes, and the tile is then set
                                ' to Top 247, Left 200.
                                If triangle53_1.Top - ctrl.Top + 53 <= 10 And triangle53_1.Top - ctrl.Top + 53 >= -10 And triangle53_1.Left - ctrl.Left <= 10 And triangle53_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle53_1.Top = ctrl.Top - 53
                                        triangle53_1.Left = ctrl.Left
                                        triangle53_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this anchor, looks for a placed even-numbered tile exactly 30 pixels to the
            ' left (d suffix, couleur 1 to 4) and stores its number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        Dim controls = Panel1.Controls
                        For Each ctrl2 In controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then checks for a tile exactly 30 pixels to the right (g suffix, couleur 3 or 4). A
            ' match sets chiffre3g and the same trd3 flag, and a mismatch undoes the placement
            ' like every other failed neighbour check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        Dim controls = Panel1.Controls
                        For Each ctrl3 In controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_1.Left + 30 = ctrl3.Left And triangle53_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupied-slot test for the position chosen by the third search.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    Dim controls = Panel1.Controls
                    For Each ctrl4 In controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then

                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's chiffre2h with the tile's chiffre1b; the second
            ' row, when trd3 is set, shows chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul4 As New calculseul
                calcul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2h
                    calcul4.chiffre2.Text = chiffre1b
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul4.chiffre1.Text = chiffre2h
                        calcul4.chiffre2.Text = chiffre1b
                    Else
                        calcul4.chiffre1.Text = chiffre1b
                        calcul4.chiffre2.Text = chiffre2h
                    End If

                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2h
                        calcul4.chiffre2.Text = chiffre1b
                    Else
                        calcul4.chiffre1.Text = chiffre1b
                        calcul4.chiffre2.Text = chiffre2h
                    End If


                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul4.chiffre1.Text = chiffre2h
                        calcul4.chiffre2.Text = chiffre1b
                    Else
                        calcul4.chiffre1.Text = chiffre1b
                        calcul4.chiffre2.Text = chiffre2h
                    End If


                    calcul4.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If

                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4h
                        calcul4.chiffre6.Text = chiffre1b
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If

                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If


                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul4.chiffre5.Text = chiffre4h
                            calcul4.chiffre6.Text = chiffre1b
                        Else
                            calcul4.chiffre5.Text = chiffre1b
                            calcul4.chiffre6.Text = chiffre4h
                        End If


                        calcul4.signe3.Text = ":"
                    End If
                End If

                ' As in the other searches, rows with no matched neighbour are blanked and their
                ' result boxes disabled.
                If trd3 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Every failing check has already left the handler, so reaching here with an anchor flag
        ' set means the tile stayed placed. The counter is raised once per such release and shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor matched, the tile is put back at triangle53_2's position; Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle53_1.Top = triangle53_2.Top
            triangle53_1.Left = triangle53_2.Left
        End If

    End Sub
End Class
