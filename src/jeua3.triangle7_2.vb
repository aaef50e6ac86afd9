' Handles the release of the draggable triangle7_2 piece on Panel1. A right click swaps it for
' triangle7_3. Otherwise the drop is tested against placed pieces (disabled controls named
' triangleN_M) in up to three phases: beside a left neighbour, beside a right neighbour, or under
' a piece above. Each phase snaps the piece, then checks further touching neighbours by colour and
' rejects occupied slots. On success it opens a calculseul form that pairs each neighbour's value
' with this piece's edge value. The phases share the tr flags and chiffre fields, set through
' couleur_triangle and chiffrage from the keys placed in couleur1 and chiffre.
Partial Public Class jeua3
    ''' <summary>
    ''' Any Exit Sub below leaves the piece at its current position and skips the calculseul form,
    ''' the reset onto triangle7_1 and the counter update at the end. Only a drop that reaches the
    ''' end without snapping is moved back.
    ''' </summary>
    Private Sub triangle7_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_2.MouseUpEvent

        ' A right click swaps in triangle7_3, and the drop checks below do not run for triangle7_2.
        If e.button = 2 Then
            ' No position is copied here, so triangle7_3 appears wherever it already was, in front
            ' of the other controls.
            triangle7_2.Visible = False
            triangle7_3.Visible = True
            triangle7_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. A button value other than 1 or 2 still runs
        ' the drop checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '///////////////////GAUCHE DROITE HAUT SEULE START/////////////////////

        'SI LA CARD 7 2 EST COINCÉE A GAUCHE
        trg1 = 0
        ' All nine flags must start at 0 on every drop because they outlive the call. trgN marks
        ' that phase N snapped the piece, and trdN and trhN mark the second and third neighbours
        ' that phase found. Stale values would open a form or skip a phase.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values. Each one is paired with the value a neighbour
        ' shows on the opposite edge: chiffre1g with a left neighbour's d key, chiffre1d with a
        ' right neighbour's g key, and chiffre1h with an upper piece's b key.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 3
        ' Phase 1 scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5.
        ' triangle7_2 has an even suffix, so it can never be its own candidate here. Each name is
        ' compared with every control in Panel1, and a later matching control overwrites what an
        ' earlier one set.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' triangle is not declared locally, so this name is held in a field that the later
                ' phases reuse.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) count as candidates. A candidate is
                        ' also considered only while the dropped piece's top is more than one
                        ' triangle1_1 height above socle1's top, so a lower drop never snaps here.
                        If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives the key "coul12_3d".
                            ' couleur_triangle runs for every placed candidate before the distance
                            ' test, and the couleur it sets is read just below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' The snap test requires the piece to be within 10 pixels, inclusive,
                            ' of the slot 30 pixels to the right of the candidate at the same top.
                            ' Example: a candidate at Left 100, Top 200 and a drop at Left 135,
                            ' Top 195 give offsets 5 and -5, so the piece snaps to Left 130, Top
                            ' 200. A drop at Left 141 gives 11 and is ignored.
                            If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left + 30) <= 10 And triangle7_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d key must have colour 1 or 4 to accept the
                                ' piece on its right. Any other value ends the whole drop with the
                                ' piece left where it currently is, so there is no reset and no
                                ' form.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the key held in chiffre and sets chiffred.
                                    ' Copying it into chiffre2d keeps it in a field of its own for
                                    ' the first form row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle7_2.Top = ctrl.Top
                                    triangle7_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test this handler uses to recognise other pieces as
                                    ' candidates.
                                    triangle7_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This looks for phase 1's second neighbour. Once snapped, a placed piece whose left is
        ' exactly 30 pixels to the right at the same top counts as a right neighbour. Exact
        ' equality works because the snap has just aligned the piece to its candidate.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' The same odd-suffix names are scanned again, this time reading each
                    ' candidate's g key.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle7_2.Left + 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                    ' A right neighbour must show colour 3 or 4 on its g key.
                                    ' Otherwise the piece keeps its snapped position but is
                                    ' re-enabled so it can be dragged again, and the drop ends
                                    ' without a form or a count.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This neighbour value feeds the second form row against
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This looks for phase 1's third neighbour. A placed piece exactly 53 pixels higher at the
        ' same left sits above this one and is read through its b key. Example: a piece at Top 253
        ' looks for a candidate at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                    ' Colour 2 or 4 on the upper piece's b key is accepted.
                                    ' Anything else re-enables the piece in place and ends the
                                    ' drop.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b holds the neighbour value for the third row,
                                        ' which is paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is an occupancy check over the pieces with even suffixes 2, 4 and 6. If another
        ' placed one already sits at exactly this position, the piece is re-enabled where it is
        ' and the drop ends before any form opens. The name test excludes triangle7_2 itself,
        ' which would always match once the snap has disabled it. This check runs even when phase
        ' 1 found nothing.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                triangle7_2.Enabled = True
                                triangle7_2.Top = triangle7_2.Top
                                triangle7_2.Left = triangle7_2.Left
                                triangle7_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Phase 1 succeeded, so a new calculseul form is filled in three rows: row 1 for the left
        ' neighbour, row 2 for the right neighbour and row 3 for the piece above. Each row's
        ' operands and sign depend on the shared operation value.
        If trg1 = 1 Then
            Dim resoudre As calculseul
            resoudre = New calculseul

            ' The form is shown first, and its labels are written afterwards on the already
            ' visible form.
            resoudre.Show()

            ' Operation 1 adds, with the neighbour's value first. Operations 2 and 4 subtract and
            ' divide, with the value that compares greater first. Operation 3 multiplies in a
            ' random order. Example: chiffre2d 7 under operation 2 shows 7 - 2, and chiffre2d 1
            ' shows 2 - 1. An operation outside 1 to 4 leaves row 1 as the form created it.
            If operation = 1 Then
                resoudre.chiffre1.Text = chiffre2d
                resoudre.chiffre2.Text = chiffre1g
                resoudre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On a tie the else branch puts chiffre1g first. Both operands are equal, so the
                ' display is the same either way.
                If chiffre2d > chiffre1g Then
                    resoudre.chiffre1.Text = chiffre2d
                    resoudre.chiffre2.Text = chiffre1g
                Else
                    resoudre.chiffre1.Text = chiffre1g
                    resoudre.chiffre2.Text = chiffre2d
                End If
                resoudre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A result of 1
                ' keeps the neighbour's value first and 2 swaps the operands. Randomize reseeds
                ' from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resoudre.chiffre1.Text = chiffre2d
                    resoudre.chiffre2.Text = chiffre1g
                Else
                    resoudre.chiffre1.Text = chiffre1g
                    resoudre.chiffre2.Text = chiffre2d
                End If
                resoudre.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division follows the same ordering as subtraction. For example, 8 and 2 show as
                ' 8 : 2 whichever edge holds the 8.
                If chiffre2d > chiffre1g Then
                    resoudre.chiffre1.Text = chiffre2d
                    resoudre.chiffre2.Text = chiffre1g
                Else
                    resoudre.chiffre1.Text = chiffre1g
                    resoudre.chiffre2.Text = chiffre2d
                End If
                resoudre.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    resoudre.chiffre3.Text = chiffre3g
                    resoudre.chiffre4.Text = chiffre1d
                    resoudre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resoudre.chiffre3.Text = chiffre3g
                        resoudre.chiffre4.Text = chiffre1d
                    Else
                        resoudre.chiffre3.Text = chiffre1d
                        resoudre.chiffre4.Text = chiffre3g
                    End If
                    resoudre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resoudre.chiffre3.Text = chiffre3g
                        resoudre.chiffre4.Text = chiffre1d
                    Else
                        resoudre.chiffre3.Text = chiffre1d
                        resoudre.chiffre4.Text = chiffre3g
                    End If
                    resoudre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resoudre.chiffre3.Text = chiffre3g
                        resoudre.chiffre4.Text = chiffre1d
                    Else
                        resoudre.chiffre3.Text = chiffre1d
                        resoudre.chiffre4.Text = chiffre3g
                    End If
                    resoudre.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    resoudre.chiffre5.Text = chiffre4b
                    resoudre.chiffre6.Text = chiffre1h
                    resoudre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resoudre.chiffre5.Text = chiffre4b
                        resoudre.chiffre6.Text = chiffre1h
                    Else
                        resoudre.chiffre5.Text = chiffre1h
                        resoudre.chiffre6.Text = chiffre4b
                    End If
                    resoudre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resoudre.chiffre5.Text = chiffre4b
                        resoudre.chiffre6.Text = chiffre1h
                    Else
                        resoudre.chiffre5.Text = chiffre1h
                        resoudre.chiffre6.Text = chiffre4b
                    End If
                    resoudre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resoudre.chiffre5.Text = chiffre4b
                        resoudre.chiffre6.Text = chiffre1h
                    Else
                        resoudre.chiffre5.Text = chiffre1h
                        resoudre.chiffre6.Text = chiffre4b
                    End If
                    resoudre.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour gets "/" in both operand labels and its answer box, and that
            ' answer box is disabled.
            If trd1 = 0 Then
                resoudre.chiffre3.Text = "/"
                resoudre.chiffre4.Text = "/"
                resoudre.resultat2.Text = "/"
                resoudre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resoudre.chiffre5.Text = "/"
                resoudre.chiffre6.Text = "/"
                resoudre.resultat3.Text = "/"
                resoudre.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is disabled as well, leaving only row 1
            ' to answer.
            If trd1 = 0 And trh1 = 0 Then
                resoudre.total.Text = "/"
                resoudre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row are set to nombrechiffre
            ' followed by " x". Blanked rows keep their m labels untouched.
            If chiffremultiple = 1 Then
                resoudre.m1.Text = nombrechiffre & " x"
                resoudre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resoudre.m3.Text = nombrechiffre & " x"
                    resoudre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resoudre.m5.Text = nombrechiffre & " x"
                    resoudre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Phase 2 runs only when phase 1 did not snap. It tests whether the piece sits to the left
        ' of a placed candidate, near the slot 30 pixels left of it, and reads the candidate's g
        ' key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This uses the same 10 pixel tolerance, mirrored. A candidate at
                                ' Left 100, Top 200 and a drop at Left 65 give 65 - 70 = -5, so
                                ' the piece snaps to Left 70, Top 200.
                                If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left - 30) <= 10 And triangle7_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's g key must have colour 3 or 4. A mismatch
                                    ' ends the drop with the piece left where it currently is.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_2.Top = ctrl.Top
                                        triangle7_2.Left = ctrl.Left - 30
                                        triangle7_2.Enabled = False
                                        trg2 = 1
                                        ' gauche records in a field that phase 2 snapped the
                                        ' piece. This handler never reads it back.
                                        gauche = 1

                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for phase 2's second neighbour: a placed piece exactly 30 pixels to the
            ' left at the same top. It is read through its d key, needs colour 1 or 4, and its
            ' value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' Exact equality is used here because the piece was just
                                    ' aligned by the phase 2 snap.
                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for phase 2's third neighbour: the piece exactly 53 pixels above. It is
            ' read through its b key and needs colour 2 or 4, as in phase 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check as in phase 1, run on the phase 2 path. It also
            ' ends the drop before the form when another even-suffix piece occupies the slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The phase 2 form has three rows. Row 1 pairs the candidate's chiffre2g with
            ' chiffre1d, row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs the upper neighbour's chiffre4b with chiffre1h. Ordering and signs follow the
            ' phase 1 rules.
            If trg2 = 1 Then

                Dim resoudre As calculseul
                resoudre = New calculseul

                resoudre.Show()

                If operation = 1 Then
                    resoudre.chiffre1.Text = chiffre2g
                    resoudre.chiffre2.Text = chiffre1d
                    resoudre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resoudre.chiffre1.Text = chiffre2g
                        resoudre.chiffre2.Text = chiffre1d
                    Else
                        resoudre.chiffre1.Text = chiffre1d
                        resoudre.chiffre2.Text = chiffre2g
                    End If
                    resoudre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resoudre.chiffre1.Text = chiffre2g
                        resoudre.chiffre2.Text = chiffre1d
                    Else
                        resoudre.chiffre1.Text = chiffre1d
                        resoudre.chiffre2.Text = chiffre2g
                    End If
                    resoudre.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resoudre.chiffre1.Text = chiffre2g
                        resoudre.chiffre2.Text = chiffre1d
                    Else
                        resoudre.chiffre1.Text = chiffre1d
                        resoudre.chiffre2.Text = chiffre2g
                    End If
                    resoudre.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        resoudre.chiffre3.Text = chiffre3d
                        resoudre.chiffre4.Text = chiffre1g
                        resoudre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        resoudre.chiffre5.Text = chiffre4b
                        resoudre.chiffre6.Text = chiffre1h
                        resoudre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resoudre.chiffre5.Text = chiffre4b
                            resoudre.chiffre6.Text = chiffre1h
                        Else
                            resoudre.chiffre5.Text = chiffre1h
                            resoudre.chiffre6.Text = chiffre4b
                        End If
                        resoudre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resoudre.chiffre5.Text = chiffre4b
                            resoudre.chiffre6.Text = chiffre1h
                        Else
                            resoudre.chiffre5.Text = chiffre1h
                            resoudre.chiffre6.Text = chiffre4b
                        End If
                        resoudre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resoudre.chiffre5.Text = chiffre4b
                            resoudre.chiffre6.Text = chiffre1h
                        Else
                            resoudre.chiffre5.Text = chiffre1h
                            resoudre.chiffre6.Text = chiffre4b
                        End If
                        resoudre.signe3.Text = ":"
                    End If

                End If

                ' Missing rows and the total are blanked and disabled under the same conditions as
                ' in phase 1, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    resoudre.chiffre3.Text = "/"
                    resoudre.chiffre4.Text = "/"
                    resoudre.resultat2.Text = "/"
                    resoudre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resoudre.chiffre5.Text = "/"
                    resoudre.chiffre6.Text = "/"
                    resoudre.resultat3.Text = "/"
                    resoudre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resoudre.total.Text = "/"
                    resoudre.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resoudre.m1.Text = nombrechiffre & " x"
                    resoudre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resoudre.m3.Text = nombrechiffre & " x"
                        resoudre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resoudre.m5.Text = nombrechiffre & " x"
                        resoudre.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Phase 3 runs only if neither earlier phase snapped. It tests whether the piece sits
        ' directly under a placed candidate, 53 pixels lower at the same left, and reads the
        ' candidate's b key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Tolerance example: a candidate at Top 200, Left 100 and a drop
                                ' at Top 250, Left 104 give 250 - 200 - 53 = -3 and a left offset
                                ' of 4. The piece therefore snaps to Top 253, Left 100.
                                If triangle7_2.Top - ctrl.Top - 53 <= 10 And triangle7_2.Top - ctrl.Top - 53 >= -10 And triangle7_2.Left - ctrl.Left <= 10 And triangle7_2.Left - ctrl.Left >= -10 Then
                                    ' The candidate's b key must have colour 2 or 4. Otherwise the
                                    ' drop ends with the piece left where it currently is.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle7_2.Top = ctrl.Top + 53
                                        triangle7_2.Left = ctrl.Left
                                        triangle7_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece under its candidate, the neighbour exactly 30 pixels to its left at
            ' the same top is read through its d key. Colour 1 or 4 is accepted, storing chiffre3d
            ' and setting trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The neighbour exactly 30 pixels to the right is read through its g key into
            ' chiffre4g. In this phase trh3 marks that right neighbour, not a piece above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle7_2.Left + 30 = ctrl3.Left And triangle7_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same occupancy check, run on the phase 3 path.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then
                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The phase 3 form has three rows. Row 1 pairs the upper candidate's chiffre2b with
            ' chiffre1h, row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim resoudre As calculseul
                resoudre = New calculseul

                resoudre.Show()
                If operation = 1 Then
                    resoudre.chiffre1.Text = chiffre2b
                    resoudre.chiffre2.Text = chiffre1h
                    resoudre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resoudre.chiffre1.Text = chiffre2b
                        resoudre.chiffre2.Text = chiffre1h
                    Else
                        resoudre.chiffre1.Text = chiffre1h
                        resoudre.chiffre2.Text = chiffre2b
                    End If
                    resoudre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resoudre.chiffre1.Text = chiffre2b
                        resoudre.chiffre2.Text = chiffre1h
                    Else
                        resoudre.chiffre1.Text = chiffre1h
                        resoudre.chiffre2.Text = chiffre2b
                    End If
                    resoudre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resoudre.chiffre1.Text = chiffre2b
                        resoudre.chiffre2.Text = chiffre1h
                    Else
                        resoudre.chiffre1.Text = chiffre1h
                        resoudre.chiffre2.Text = chiffre2b
                    End If
                    resoudre.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        resoudre.chiffre3.Text = chiffre3d
                        resoudre.chiffre4.Text = chiffre1g
                        resoudre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resoudre.chiffre3.Text = chiffre3d
                            resoudre.chiffre4.Text = chiffre1g
                        Else
                            resoudre.chiffre3.Text = chiffre1g
                            resoudre.chiffre4.Text = chiffre3d
                        End If
                        resoudre.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        resoudre.chiffre5.Text = chiffre4g
                        resoudre.chiffre6.Text = chiffre1d
                        resoudre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resoudre.chiffre5.Text = chiffre4g
                            resoudre.chiffre6.Text = chiffre1d
                        Else
                            resoudre.chiffre5.Text = chiffre1d
                            resoudre.chiffre6.Text = chiffre4g
                        End If
                        resoudre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resoudre.chiffre5.Text = chiffre4g
                            resoudre.chiffre6.Text = chiffre1d
                        Else
                            resoudre.chiffre5.Text = chiffre1d
                            resoudre.chiffre6.Text = chiffre4g
                        End If
                        resoudre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resoudre.chiffre5.Text = chiffre4g
                            resoudre.chiffre6.Text = chiffre1d
                        Else
                            resoudre.chiffre5.Text = chiffre1d
                            resoudre.chiffre6.Text = chiffre4g
                        End If
                        resoudre.signe3.Text = ":"
                    End If

                End If


                ' Blanking of missing rows follows trd3 and trh3, as in the other phases.
                If trd3 = 0 Then
                    resoudre.chiffre3.Text = "/"
                    resoudre.chiffre4.Text = "/"
                    resoudre.resultat2.Text = "/"
                    resoudre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resoudre.chiffre5.Text = "/"
                    resoudre.chiffre6.Text = "/"
                    resoudre.resultat3.Text = "/"
                    resoudre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resoudre.total.Text = "/"
                    resoudre.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resoudre.m1.Text = nombrechiffre & " x"
                    resoudre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resoudre.m3.Text = nombrechiffre & " x"
                        resoudre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resoudre.m5.Text = nombrechiffre & " x"
                        resoudre.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No phase snapped and no earlier exit occurred, so the piece is moved onto triangle7_1's
        ' position. This covers drops near no candidate and drops too low above socle1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_2.Top = triangle7_1.Top
            triangle7_2.Left = triangle7_1.Left
        End If

        ' A snap that reaches this point increments compteurtriangle and shows it in compteur. A
        ' drop ended by a colour mismatch or an occupied slot after snapping never gets here, so
        ' it is not counted even though the piece stays at the snapped position.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
