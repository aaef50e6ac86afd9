' Handles the mouse release on the triangle10_3 piece. It tries to snap the piece against an
' even-numbered piece in Panel1 that is already placed (disabled), checks the colour code of the
' touching edge through couleur_triangle, and reads that edge's number through chiffrage. Three
' anchor attempts run in a fixed order: the 'd' edge, then the 'g' edge, then the 'h' edge, and
' each later attempt runs only when the earlier ones found nothing. After a snap, exact-position
' scans collect extra neighbours, an overlap scan rejects a spot already taken by a disabled
' odd-numbered piece, and a new calculseul window is filled with up to three operations chosen by
' operation. Any rejection moves the piece back onto triangle10_2's position and leaves the
' handler early, while a successful snap increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    Private Sub triangle10_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_3.MouseUpEvent
        ' Right button hides this piece and shows triangle10_4 in front of it. The placement checks
        ' below do not run for triangle10_3.
        If e.button = 2 Then
            triangle10_3.Visible = False
            triangle10_4.Visible = True
            triangle10_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. Any other button except 2 still falls
            ' through to the placement checks with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' Every flag starts at 0 on each release. The blocks below set a flag to 1 when their
        ' check succeeds and later branch on it, so a flag still at 0 means that check found
        ' nothing. trg1 to trg3 record which anchor snapped, and the trd and trh flags record
        ' extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle10_3's own three numbers, fixed in code. When the calculseul rows are
        ' filled, chiffre1g is paired with a 'd' anchor, chiffre1d with a 'g' anchor and chiffre1b
        ' with any 'h' match.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7

        ' First anchor attempt. It builds every name from triangle1_2 to triangle61_6 with the
        ' even suffixes 2, 4 and 6, and looks each one up in Panel1.Controls; a name with no
        ' control simply never matches. Only disabled pieces whose Top lies above socle1.Top minus
        ' triangle1_1.Height can serve as an anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 183 candidate names (61 x 3) triggers a full pass over
                ' Panel1.Controls, so one scan walks the whole collection 183 times.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' triangle5_4 gives couleur1 = "coul5_4d". The code reads couleur
                            ' straight after couleur_triangle returns and treats it as that edge's
                            ' colour code.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            Call couleur_triangle()

                            ' Tolerance window: the drop is accepted when the piece lies within 10
                            ' px, vertically and horizontally, of the spot 30 px to the right of
                            ' ctrl. Example: ctrl at Left 100, Top 200 and the piece at Left 138,
                            ' Top 195 give 138 - 130 = 8 and 195 - 200 = -5, both inside ±10.
                            If triangle10_3.Top - ctrl.Top <= 10 And triangle10_3.Top - ctrl.Top >= -10 And triangle10_3.Left - (ctrl.Left + 30) <= 10 And triangle10_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour codes 1 and 4 are accepted on this edge. Any other code
                                ' rejects the drop at once, even when other candidates have not
                                ' been examined yet.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage is called with chiffre set to the same edge
                                    ' string. Its chiffred result is copied into chiffre2d before
                                    ' the next lookup can overwrite it.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap aligns the piece exactly with ctrl: the same Top,
                                    ' and a Left exactly 30 px greater. The neighbour scans below
                                    ' use exact equality and rely on this. Disabling the piece
                                    ' marks it as placed, so later scans treat it like the other
                                    ' placed pieces.
                                    triangle10_3.Top = ctrl.Top
                                    triangle10_3.Left = ctrl.Left + 30
                                    triangle10_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection puts the piece back at triangle10_2's Top and
                                    ' Left and returns at once, skipping every later step,
                                    ' including the counter update at the end.
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    Exit Sub
                                End If


                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Far-side neighbour: after a 'd' snap, this looks for a disabled even piece sitting
        ' exactly 30 px further right on the same Top and checks that piece's 'g' edge. No
        ' tolerance applies here, so a match needs coordinates that are exactly equal.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                Call couleur_triangle()

                                If triangle10_3.Left + 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 are accepted on a 'g' edge. On a mismatch the
                                    ' piece is also re-enabled, undoing the Enabled = False set by
                                    ' the snap, before it is sent back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next
                Next
            Next

        End If

        ' Vertical neighbour: this looks for a disabled even piece exactly 53 px below, with the
        ' same Left, and checks its 'h' edge, accepting codes 3 or 4. Its number goes into
        ' chiffre4h for the third calculation row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                Call couleur_triangle()

                                If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-numbered pieces (suffixes 1, 3, 5). If another disabled one
        ' already sits at exactly this Top and Left, the spot is taken and the piece is sent back
        ' re-enabled. The name test stops triangle10_3, now disabled at that spot, from matching
        ' itself. This check runs even when no anchor was found, against the unsnapped drop
        ' position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_3.Top = ctrl4.Top And _
                            triangle10_3.Left = ctrl4.Left And _
                            ctrl4.Name <> "triangle10_3" Then
                                triangle10_3.Enabled = True
                                triangle10_3.Top = triangle10_2.Top
                                triangle10_3.Left = triangle10_2.Left
                                triangle10_3.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Successful 'd' anchor: a fresh calculseul window is created and shown on every such
        ' release. Timer2 is started and valide.Text is set to "1" before the rows are filled from
        ' the numbers gathered above.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign. Addition always shows the neighbour's number first, then
            ' this piece's chiffre1g.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. With chiffre2d = 5 and chiffre1g =
                ' 2 the row reads 5 - 2. On a tie the Else branch puts chiffre1g first, which
                ' shows the same two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 falls in [1, 3) and Int yields 1 or 2 with equal chance. Randomize
                ' reseeds from the system timer first.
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
                ' Division uses the same larger-first order as subtraction, shown with the ':'
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' The second row is filled only when the far-side neighbour was found. It pairs
            ' chiffre3g with this piece's chiffre1d, using the same ordering rule for each
            ' operation.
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
                    ' mul is drawn again for each row, so two multiplication rows in the same
                    ' window can come out in different orders.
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

            ' The third row pairs the vertical neighbour's chiffre4h with chiffre1b, and only when
            ' that neighbour was found.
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


            ' A row with no neighbour is shown as "/" and its result field is disabled, so it
            ' cannot be filled in. When neither extra row exists, total is blanked and disabled
            ' too, leaving only the first row active.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's m labels get nombrechiffre followed by
            ' " x". Rows shown as "/" leave their m labels as they were.
            If chiffremultiple = 1 Then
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

        ' Second anchor attempt, run only when the 'd' attempt found nothing. The same scan now
        ' looks for a spot 30 px to the left of a placed piece and checks that piece's 'g' edge
        ' against codes 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                Call couleur_triangle()

                                ' Same ±10 px window, now centred on ctrl.Left - 30. Example: ctrl
                                ' at Left 100 and the piece at Left 65 give 65 - 70 = -5, which is
                                ' accepted. The snap then sets Left to 70.
                                If triangle10_3.Top - ctrl.Top <= 10 And _
                                triangle10_3.Top - ctrl.Top >= -10 And _
                                triangle10_3.Left - (ctrl.Left - 30) <= 10 And _
                                triangle10_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_3.Top = ctrl.Top
                                        triangle10_3.Left = ctrl.Left - 30
                                        triangle10_3.Enabled = False
                                        trg2 = 1
                                        ' Besides trg2, this branch also sets gauche to 1. The
                                        ' other two anchor branches leave gauche untouched.
                                        gauche = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Mirror of the first neighbour scan. It looks for a disabled even piece exactly 30 px
            ' to the left on the same Top and checks its 'd' edge against codes 1 or 4, which
            ' gives chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Call couleur_triangle()

                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' Same 53 px vertical check as in the first attempt. It writes the shared chiffre4h
            ' but records success in its own flag, trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    Call couleur_triangle()

                                    If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap rejection as after the first attempt. It compares against the 'g' snap
            ' position, or against the raw drop position when nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top And _
                                triangle10_3.Left = ctrl4.Left And _
                                ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' Calculation window for a 'g' anchor. Row one pairs chiffre2g with chiffre1d, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: with chiffre2g = 1 and chiffre1d = 3 the test
                    ' fails, so the row is written as 3 - 1.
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
                        ' As in the first block, every multiplication row draws its own random
                        ' order.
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


                ' The placeholder rules match the first block, now keyed on trd2 and trh2.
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

                ' The m labels follow the same rule, using the trd2 and trh2 flags.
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

        End If

        ' Third anchor attempt, run only when neither side snap worked. It looks for a placed even
        ' piece about 53 px below the drop point and checks that piece's 'h' edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                Call couleur_triangle()

                                ' Rearranged, this requires |triangle10_3.Top - (ctrl.Top - 53)|
                                ' <= 10 and a Left difference within ±10. Example: ctrl.Top = 300
                                ' and the piece at Top 250 give 250 - 300 + 53 = 3, which is
                                ' accepted. The snap below then sets Top to 247.
                                If triangle10_3.Top - ctrl.Top + 53 <= 10 And _
                                triangle10_3.Top - ctrl.Top + 53 >= -10 And _
                                triangle10_3.Left - ctrl.Left <= 10 And _
                                triangle10_3.Left - ctrl.Left >= -10 Then

                                    ' Codes 3 and 4 are accepted on an 'h' edge. The anchor's
                                    ' number becomes chiffre2h and the piece is placed exactly 53
                                    ' px above ctrl with the same Left.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle10_3.Top = ctrl.Top - 53
                                        triangle10_3.Left = ctrl.Left
                                        triangle10_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_3.Top = triangle10_2.Top
                                        triangle10_3.Left = triangle10_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' With the piece now above its anchor, the side neighbours are looked up. The first is
            ' a piece exactly 30 px to the left, checked on its 'd' edge, which sets chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Call couleur_triangle()

                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Then a piece exactly 30 px to the right is checked on its 'g' edge against codes 2
            ' or 4. A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    Call couleur_triangle()

                                    If triangle10_3.Left + 30 = ctrl3.Left And triangle10_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle10_3.Top = triangle10_2.Top
                                            triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap rejection runs again, this time against the 'h' snap position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top And _
                                triangle10_3.Left = ctrl4.Left And _
                                ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top
                                    triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' Calculation window for an 'h' anchor. Row one pairs chiffre2h with chiffre1b. Row
            ' two, when trd3 is 1, pairs chiffre3d with chiffre1g. Row three is keyed on trh3.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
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
                    ' Division again puts the larger of chiffre2h and chiffre1b first. For
                    ' example, chiffre2h = 7 against chiffre1b = 7 falls to the Else branch and
                    ' shows 7 : 7.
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


                ' Same "/" placeholders and disabled result fields as the other blocks, keyed on
                ' trd3 and trh3.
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

                ' The m labels follow the same rule, using the trd3 and trh3 flags.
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

        ' Any successful anchor counts as one placement: compteurtriangle is incremented and shown
        ' in compteur. Every rejection returned earlier, so rejected drops never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any of the three attempts, so the piece returns to triangle10_2's
        ' position. This handler has not disabled it, because only a snap does that.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_3.Top = triangle10_2.Top
            triangle10_3.Left = triangle10_2.Left
        End If

    End Sub

End Class
