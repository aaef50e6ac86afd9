' Handles the release of the draggable piece triangle37_4 on Panel1. A right click swaps it for
' triangle37_5. Any other release tries to snap it beside a placed odd-numbered triangle in one of
' three relative spots: right of it, left of it, or below it. Each attempt checks the anchor's
' edge colour through couleur_triangle and reads edge digits through chiffrage, then probes two
' further neighbours and rejects the drop if a placed even-numbered piece already sits on the same
' spot. A successful placement opens a new calculseul form with up to three arithmetic lines built
' from the paired digits and the current operation, starts Timer2 and raises the placement
' counter. Everything runs on class-level state (the tr flags, the chiffre fields, couleur,
' operation, chiffremultiple, nombrechiffre) shared with couleur_triangle and chiffrage.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle37_4. The three placement attempts run in a
    ''' fixed order, and each one runs only if the earlier ones did not snap, so a drop that fits
    ''' several spots takes the earliest. A colour mismatch in any attempt ends the handler at once,
    ''' without trying the later attempts.
    ''' </summary>
    Private Sub triangle37_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_4.MouseUpEvent
        'retour triangle si clic droit et stocker case vide + chiffre
        If e.button = 2 Then
            triangle37_4.Visible = False
            triangle37_5.Visible = True
            ' BringToFront puts the newly shown piece on top of the z-order, so it is drawn over
            ' any control it overlaps.
            triangle37_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag, but every button other than 2 falls through to the
        ' placement logic below.
        If e.button = 1 Then _mouseDown = False

        'effacer triangles deja en place (vide le socle)
        trg1 = 0
        ' Each attempt writes its own trg/trd/trh triple. Clearing all nine here makes the later
        ' tests such as trg1 = 0 reflect only this drop, not a previous one.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge digits of this piece. Each snapped neighbour's digit is paired with the one
        ' of these that faces it: chiffre1g with a neighbour to the left, chiffre1d with one to
        ' the right, chiffre1h with one above.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 1

        ' First attempt, snapping to the right of an anchor. It walks the odd-numbered names
        ' triangle1_1 to triangle61_5 (suffixes 1, 3, 5, so 183 names) and makes a full pass over
        ' Panel1.Controls for each name.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Names are built as text, so a control is found only if its Name matches exactly,
                ' e.g. a = 12, b = 3 gives "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only placed (disabled) triangles can anchor a drop, and only while the
                        ' piece's top is above socle1's top minus one triangle height. All three
                        ' attempts share this limit, so a drop lower down never snaps and the
                        ' piece ends back at triangle37_1's position.
                        If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest: triangle12_3 gives "12_3" and couleur1 "coul12_3d". The
                            ' length 12 reaches past any suffix. couleur is read right after
                            ' couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' Snap test with a 10-pixel tolerance on both axes around the spot 30
                            ' px right of the anchor at the same top. For an anchor at Left 100,
                            ' Top 200, a drop with Left 120 to 140 and Top 190 to 210 is accepted.
                            If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left + 30) <= 10 And triangle37_4.Left - (ctrl.Left + 30) >= -10 Then   'lache le bouton souris sur case a gauche du triangle vide

                                ' Only colour 3 or 4 on the anchor's d side is accepted. Any other
                                ' value sends the piece home and ends the handler, even if a
                                ' different anchor would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same d-suffixed name, and its
                                    ' result is read from chiffred into chiffre2d, the digit
                                    ' paired with chiffre1g in row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset and disabled. Later
                                    ' iterations of this scan, and the exact-equality probes
                                    ' below, then compare against the snapped coordinates, not the
                                    ' raw drop point.
                                    triangle37_4.Top = ctrl.Top
                                    triangle37_4.Left = ctrl.Left + 30
                                    triangle37_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' No Enabled reset is needed here, because the piece is
                                    ' disabled only after a successful colour check.
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour probe. Only a placed odd triangle exactly 30 px right of the snapped
        ' piece at the same top counts. There is no tolerance, since the piece now sits on exact
        ' grid coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour's g-suffixed colour name is checked, because its g
                                ' side is the one facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For a piece snapped at Left 130, Top 200, only a placed triangle
                                ' at Left 160, Top 200 passes.
                                If triangle37_4.Left + 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                    ' Colour 1 or 4 is required. The neighbour's g digit goes to
                                    ' chiffre3g and is later paired with chiffre1d in row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece goes home and is
                                        ' re-enabled. The handler exits with trg1 still 1, so no
                                        ' form is shown and the counter is not raised.
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper-neighbour probe. A placed odd triangle exactly 53 px above at the same left
        ' qualifies, e.g. piece Top 200 needs neighbour Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                    ' The neighbour's b colour must be 2 or 4. Its b digit goes to
                                    ' chiffre4b and is paired with chiffre1h in row 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right neighbour, including
                                        ' re-enabling the already snapped piece.
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard. If a placed even-numbered triangle (suffix 2, 4 or 6) other than this
        ' piece sits at exactly the same top and left, the drop is refused. It runs before any
        ' form is built, so a refused drop shows nothing and is not counted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle37_4 is itself an even-numbered, possibly disabled, control.
                            If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                triangle37_4.Enabled = True
                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                triangle37_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A snapped first attempt opens a fresh calculseul window. Timer2 is started and valide
        ' set to "1" right after Show, before the window's fields are filled.
        If trg1 = 1 Then


            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs chiffre2d with chiffre1g. Operation 1 keeps the neighbour digit first.
            ' Operations 2 and 4 put the value that compares greater first. Operation 3 picks the
            ' order at random. Any other operation value leaves row 1 and its sign as the form
            ' created them.
            If operation = 1 Then

                '  affichae du calcul dans une fiche secondaire
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' With chiffre2d 3 and chiffre1g 4 the Else branch shows 4 - 3. Equal values also
                ' take the Else branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd
                ' + 1) is 1 or 2: Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then              ' division
                ' Division uses the same greater-first order as subtraction, so the larger operand
                ' is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If


            ' Row 2 is filled only if the right-neighbour probe matched. It pairs chiffre3g with
            ' chiffre1d under the same per-operation ordering as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre3g 2 and chiffre1d 7 the Else branch shows 7 - 2.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so two rows of one form can
                    ' have different operand orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then              ' division
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only if the upper-neighbour probe matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then              ' division
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in its operands and result, and its result
            ' box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, i.e. the calculation
            ' has a single line.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by " x". Rows 2 and 3 get their labels only when filled, while row 1's are always
            ' set.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'second calcul

        If trg1 = 0 Then

            ' Second attempt, reached only when the first did not snap. The piece is tested
            ' against the spot 30 px left of each placed odd triangle, with the same 10-pixel
            ' tolerance and socle limit.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor is on the piece's right, so its g side is
                                ' checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' For an anchor at Left 100, Top 200, a drop with Left 60 to 80
                                ' and Top 190 to 210 is accepted.
                                If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left - 30) <= 10 And triangle37_4.Left - (ctrl.Left - 30) >= -10 Then   'lache le bouton souris sur case a gauche du triangle vide

                                    ' The anchor's g colour must be 1 or 4. Its g digit goes to
                                    ' chiffre2g, paired with chiffre1d in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_4.Top = ctrl.Top
                                        ' The piece is snapped and disabled, as in the first
                                        ' attempt, before the neighbour probes use exact equality.
                                        triangle37_4.Left = ctrl.Left - 30
                                        triangle37_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is written only in this attempt within this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        ' The piece is not yet disabled at this point, so sending
                                        ' it home needs no Enabled reset.
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour probe. A placed odd triangle exactly 30 px to the left at the same
            ' top must have d colour 3 or 4. Its d digit goes to chiffre3d, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The undo re-enables the piece because it was
                                            ' disabled by the snap above.
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper-neighbour probe, identical to the first attempt's: 53 px above, b colour 2 or
            ' 4. It writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as before, now checking the position snapped to the left of the
            ' anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second attempt. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h, with the same
            ' ordering rules per operation.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    '  affichae du calcul dans une fiche secondaire
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2g 8 and chiffre1d 7 this shows 8 - 7. With 5 and 7 the Else
                    ' branch shows 7 - 5.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Same coin flip as in the first form: 1 keeps chiffre2g first, 2 puts
                    ' chiffre1d first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then              ' division
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If


                ' Row 2 here comes from the left neighbour, not from a right one as in the first
                ' form.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then              ' division
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the upper neighbour, exactly as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then              ' division
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Same blanking as in the first form: "/" in empty rows, disabled result boxes,
                ' and a disabled total when only row 1 is filled.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Operand labels are set only for rows that were filled.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'troisieme calcul 
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither earlier attempt snapped. The piece must
            ' land within 10 px of the spot 53 px below a placed odd triangle at the same left.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor sits above the piece, so its b side is checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' For an anchor at Top 100, Left 200, a drop with Top 143 to 163
                                ' and Left 190 to 210 is accepted.
                                If triangle37_4.Top - ctrl.Top - 53 <= 10 And triangle37_4.Top - ctrl.Top - 53 >= -10 And triangle37_4.Left - ctrl.Left <= 10 And triangle37_4.Left - ctrl.Left >= -10 Then   'lache le bouton souris sur case a gauche du triangle vide

                                    ' The anchor's b colour must be 2 or 4. Its b digit goes to
                                    ' chiffre2b, paired with chiffre1h in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly 53 px below the anchor, the
                                        ' same vertical offset the other attempts probe for an
                                        ' upper neighbour.
                                        triangle37_4.Top = ctrl.Top + 53
                                        triangle37_4.Left = ctrl.Left
                                        triangle37_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour probe. d colour 3 or 4, digit into chiffre3d, flag trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-neighbour probe with g colour 1 or 4. Its digit goes to chiffre4g and sets
            ' trh3, so row 3 of this form holds the right neighbour rather than an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_4.Left + 30 = ctrl3.Left And triangle37_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' The undo re-enables the piece because it was
                                            ' disabled by the snap above.
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, applied to the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third attempt. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    '  affichae du calcul dans une fiche secondaire
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2b 6 and chiffre1h 1 this shows 6 - 1.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b

                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The coin flip decides whether chiffre2b or chiffre1h is shown first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then              ' division
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If


                ' Row 2 is filled only when the left-neighbour probe of this attempt matched.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then              ' division
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right-neighbour probe of this attempt matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' With chiffre4g 3 and chiffre1d 7 the Else branch shows 7 - 3.
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then              ' division
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Same blanking rules as the other two forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' Operand labels follow the same filled-rows rule as the other forms.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' No trg flag set means no anchor was near enough in any attempt. The piece returns to
        ' triangle37_1's position, is left enabled, and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_4.Top = triangle37_1.Top
            triangle37_4.Left = triangle37_1.Left
        End If
        ' The attempts are gated, so at most one trg flag can be 1 here. Each drop that snapped
        ' and passed the colour and overlap checks adds one to compteurtriangle, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
