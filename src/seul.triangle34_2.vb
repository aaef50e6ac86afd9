' Handles the release of the draggable triangle34_2 piece: it tries to snap the piece against an
' already placed (disabled) triangle, first beside that triangle's right side, then its left side,
' then beneath it, and sends it back to triangle34_1's position when nothing fits or a colour or
' overlap check fails. Each attempt reads a side's colour and number by setting couleur1 or
' chiffre to a "coul…" name and calling couleur_triangle or chiffrage, then probes the piece's two
' other sides for exact neighbours the same way. A successful snap opens a calculseul window with
' up to three operand rows, one per touching side, shaped by the operation field, and raises the
' placed-piece counter. The flags trg*, trd* and trh* are cleared at the start of every release
' and steer all later blocks, so the blocks must run in this order.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any Exit Sub below ends the whole release, so a failed colour or overlap check skips every
    ''' later search, the calculation window and the counter.
    ''' </summary>
    Private Sub triangle34_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_2.MouseUpEvent

        ' The right button leaves the handler, so the placement checks below do not run after a
        ' right click.
        If e.button = 2 Then
            ' demasquer le crayon
            triangle34_2.Visible = False
            ' The piece is swapped for triangle34_3, and BringToFront draws the replacement above
            ' any overlapping controls.
            triangle34_3.Visible = True
            triangle34_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. A button value other than 1 or 2, such as a
        ' middle release, still runs the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags hold results for this release only. trg1, trg2 and trg3 mark a snap
        ' beside a target's right side, its left side or beneath it, and trd* and trh* mark
        ' whether operand rows 2 and 3 get filled. They must start at 0 because every later block
        ' branches on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side numbers. chiffre1g pairs with whatever touches its left
        ' side, chiffre1d with its right side, and chiffre1h with a triangle directly above it.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 8


        'triangles

        For a = 1 To 61
            ' Candidate targets are triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5,
            ' which makes 183 names. Each name is matched by scanning every control in Panel1.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A target counts only while disabled, the same mark this handler puts on
                        ' a snapped piece. The first-contact search also needs the piece to be
                        ' released higher than socle1's top minus one triangle1_1 height.
                        If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur is tested after
                            ' couleur_triangle is called with this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels on each axis around the slot 30 pixels
                            ' right of the target. For example, a target at Left 100, Top 200 and
                            ' a release at Left 137, Top 205 give 137 - 130 = 7 and 205 - 200 = 5.
                            ' Both are inside, so the piece snaps to Left 130, Top 200.
                            If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left + 30) <= 10 And triangle34_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this side. Any other value inside
                                ' the window sends the piece home at once, before the left or
                                ' lower searches are tried.
                                If couleur = 2 Or couleur = 4 Then
                                    'trouvechiffre
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre set to the same "coul…d" name,
                                    ' and chiffred is then saved as the target's number for
                                    ' operand row 1.
                                    chiffrage()
                                    chiffre2d = chiffred



                                    ' The exact snap lets the neighbour probes below use plain
                                    ' equality. Disabling the piece marks it as placed, in the
                                    ' same way targets are recognised.
                                    triangle34_2.Top = ctrl.Top
                                    triangle34_2.Left = ctrl.Left + 30
                                    triangle34_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece returns to triangle34_1's
                                    ' position and the handler stops.
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next


            Next
        Next

        ' The right-neighbour probe runs only after a snap, because it relies on the piece's exact
        ' snapped coordinates.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This test uses no tolerance. The neighbour must sit exactly 30
                                ' pixels right at the same Top, so a piece at Left 130, Top 200
                                ' needs one at Left 160, Top 200, and that neighbour's "g" side
                                ' must have couleur 3 or 4.
                                If triangle34_2.Left + 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's chiffreg becomes row 2's first operand,
                                        ' and trd1 switches that row on in the calculation window.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' A colour clash on the second side undoes the snap. The
                                        ' piece goes home and is re-enabled, since the snap had
                                        ' disabled it.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next

        End If


        ' chiffrage

        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The triangle above must be exactly 53 pixels higher at the same
                                ' Left, for example Top 147 for a piece snapped at Top 200. Its
                                ' "b" side must have couleur 1 or 4.
                                If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb, read after chiffrage, becomes row 3's first
                                        ' operand, and trh1 switches that row on.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        ' A rejected third contact is undone the same way as a
                                        ' second-side failure.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub


                                    End If
                                End If


                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' This overlap guard runs whether or not a snap happened. Any disabled piece with an even
        ' suffix (2, 4 or 6) at exactly the piece's Top and Left voids the drop. The name test
        ' skips triangle34_2 itself, which has an even suffix and, after a snap, is disabled at
        ' that very spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                triangle34_2.Enabled = True
                                triangle34_2.Top = triangle34_1.Top
                                triangle34_2.Left = triangle34_1.Left

                                triangle34_2.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next

        Next

        ' résultat côte à chiffre
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful snap. Show does not block, so
            ' the fields below are filled after the window is already visible.
            Dim calc As New calculseul
            calc.Show()

            ' Timer2 and valide are switched on only in the branches that open a calculation
            ' window.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the target's touching number with the piece's left number. operation
            ' chooses the sign: 1 keeps the order for "+", 2 and 4 put the larger value first for
            ' "-" and ":", and 3 shuffles for "x". Any other value leaves row 1's operands and
            ' sign unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The larger value goes first, so chiffre2d 5 and chiffre1g 2 display as 5 - 2. On
                ' a tie the Else branch shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"


            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds. A 1 keeps the target number first and a 2 swaps the two.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so 2 and 6 display as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"


            End If

            ' Row 2 pairs the right neighbour's chiffre3g with the piece's right number chiffre1d,
            ' using row 1's ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"


                ElseIf operation = 3 Then
                    ' Randomize reseeds before this draw, so row 2's order is picked separately
                    ' from row 1's.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"


                End If
            End If

            ' Row 3 pairs the number of the triangle above, chiffre4b, with chiffre1h, ordered the
            ' same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"


                End If
            End If

            ' A missing second contact blanks row 2 with "/" and disables its result box. Row 1 is
            ' never blanked, because this window opens only when trg1 = 1.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False

            End If


            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False

            End If

            ' When neither extra row has a contact, the total box is blanked and disabled as well,
            ' leaving only row 1.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' chiffre par 10.100.1000

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by "
                ' x" as a prefix. m1 and m2 for row 1 are always set; m3 to m6 are set only for
                ' rows that have a contact.
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '###########################################################
        'triangle gauche

        If trg1 = 0 Then

            ' The left-side search is reached only when no right-side snap happened. It uses the
            ' same candidates and height rule, but reads the target's "g" side and uses the slot
            ' 30 pixels to the left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a target at Left 100, Top 200 and a release at Left
                                ' 65, Top 195 give 65 - 70 = -5 and 195 - 200 = -5. Both are
                                ' inside ±10, so the piece snaps to Left 70, Top 200.
                                If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left - 30) <= 10 And triangle34_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 3 or 4 accepts this side. Otherwise the piece goes
                                    ' home and the handler ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        'trouvechiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row 1's target number. In this
                                        ' handler, gauche is set to 1 only on this path.
                                        chiffre2g = chiffreg

                                        triangle34_2.Top = ctrl.Top
                                        triangle34_2.Left = ctrl.Left - 30
                                        triangle34_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next


                Next
            Next

            ' The left-neighbour probe runs from the snapped position and mirrors the right-side
            ' probe.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels left at the same
                                    ' Top, so a piece at Left 70, Top 200 needs one at Left 40,
                                    ' Top 200. Its "d" side must have couleur 2 or 4, and its
                                    ' chiffred goes to chiffre3d for row 2.
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next

            End If


            ' chiffrage

            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The third contact is again the triangle 53 pixels above at
                                    ' the same Left, read on its "b" side as in the right-side
                                    ' block.
                                    If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else

                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next

            End If


            '#################################################################
            'nouveau calcul


            For h = 1 To 61
                ' The overlap guard is repeated for the left-side path, comparing the snapped
                ' position with every disabled even-suffix piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left

                                    triangle34_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next
            ' résultat côte à chiffre
            If trg2 = 1 Then
                ' In the left-side window, row 1 pairs chiffre2g with the piece's right number
                ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
                ' chiffre1h.
                Dim calc As New calculseul
                calc.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same coin flip as before. A 1 shows chiffre2g first and a 2
                    ' shows chiffre1d first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"


                End If

                ' Row 2 comes from the left neighbour here, so its partner is the piece's left
                ' number chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"


                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"


                    End If
                End If

                ' Rows without a contact are blanked and disabled exactly as in the right-side
                ' window.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If


                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' chiffre par 10.100.1000

                If chiffremultiple = 1 Then
                    ' The multiplier prefixes for the left-side window are limited to rows that
                    ' have a contact.
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '########################
        ' triangle doite

        If trg1 = 0 And trg2 = 0 Then


            ' The beneath-target search runs only when neither side snapped. It reads the
            ' candidate's "b" side and expects the piece near the spot 53 pixels below the target
            ' at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a target at Left 100, Top 200 and a release at Left
                                ' 95, Top 258 give 258 - 200 - 53 = 5 and 95 - 100 = -5. Both are
                                ' within ±10, so the piece snaps to Top 253, Left 100.
                                If triangle34_2.Top - ctrl.Top - 53 <= 10 And triangle34_2.Top - ctrl.Top - 53 >= -10 And triangle34_2.Left - ctrl.Left <= 10 And triangle34_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        'trouvechiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes row 1's target number on this path,
                                        ' and trg3 marks the beneath-target snap.
                                        chiffre2b = chiffreb

                                        triangle34_2.Top = ctrl.Top + 53
                                        triangle34_2.Left = ctrl.Left
                                        triangle34_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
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
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After a beneath-target snap, the left neighbour must be
                                    ' exactly at Left - 30 and the same Top, such as Left 70, Top
                                    ' 253 for a piece at Left 100. Its "d" colour must be 2 or 4,
                                    ' and its number goes to chiffre3d for row 2.
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else

                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' chiffrage

            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must be exactly at Left + 30 and the
                                    ' same Top, such as Left 130, Top 253. Its "g" colour must be
                                    ' 3 or 4, and its number chiffre4g feeds row 3.
                                    If triangle34_2.Left + 30 = ctrl3.Left And triangle34_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If


                                End If
                            End If

                        Next

                    Next

                Next

            End If

            '#########################################################
            ' nouveau calcul
            For h = 1 To 61
                ' The overlap guard runs once more, now against the beneath-target snap position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left

                                    triangle34_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' résultat côte à chiffre
            If trg3 = 1 Then
                ' In the beneath-target window, row 1 pairs chiffre2b with chiffre1h, row 2 pairs
                ' the left neighbour's chiffre3d with chiffre1g, and row 3 pairs the right
                ' neighbour's chiffre4g with chiffre1d.
                Dim calc As New calculseul
                calc.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    ' This coin flip decides whether chiffre2b or chiffre1h is shown first in row
                    ' 1.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"


                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"


                    End If
                End If

                ' Row 3 on this path comes from the right neighbour, so it pairs with the piece's
                ' right number chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"


                    End If
                End If

                ' Missing side neighbours blank their rows and disable the result boxes, as in the
                ' other windows.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If


                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' chiffre par 10.100.1000

                If chiffremultiple = 1 Then
                    ' The multiplier prefixes for the beneath-target window follow the same rules
                    ' as the other two windows.
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '####################################################################################
        ' si triangle34_2 ne correspond pas

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no search snapped, including drops that found no target inside any window, the
            ' piece returns to triangle34_1's position.
            triangle34_2.Top = triangle34_1.Top
            triangle34_2.Left = triangle34_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one of trg1, trg2 and trg3 can be 1, since each later search runs only while
            ' the earlier flags are 0. A successful release therefore raises the counter by
            ' exactly one, and compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
