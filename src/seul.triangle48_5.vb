' Runs when the mouse is released over the triangle48_5 piece on Panel1. It tries to snap the
' piece next to a piece that is already placed, checks that each touching edge carries an accepted
' colour code, and otherwise sends the piece back to triangle48_2's position. Three placement
' attempts run in a fixed order: to the right of a neighbour, to its left, then above it, and each
' later attempt runs only if the earlier ones snapped nothing. Shared fields carry the state
' between steps: couleur1 and chiffre name the edge to look up before couleur_triangle and
' chiffrage are called, and the results are read back from couleur and from chiffred, chiffreg or
' chiffreh. On success a new calculseul is filled with up to three operand pairs, one per touching
' edge, using the operator chosen by operation, and the placed-piece counter goes up.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every placement attempt uses the same steps: snap to a placed piece within 10 pixels,
    ''' confirm further neighbours at exact offsets (30 pixels sideways, 53 pixels down or up),
    ''' refuse the drop if the piece lands on a placed odd-suffix piece, then fill a calculseul.
    ''' Each refusal puts the piece back at triangle48_2's Top and Left and returns at once, so the
    ''' counter update at the end only runs for drops that are not refused.
    ''' </summary>
    Private Sub triangle48_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_5.MouseUpEvent

        ' A right click swaps in triangle48_6 in front of this control. The handler leaves here, so
        ' the placement checks below do not run.
        If e.button = 2 Then
            triangle48_5.Visible = False
            triangle48_6.Visible = True
            triangle48_6.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears _mouseDown. A release with any other button, apart
        ' from the right button handled above, still runs all the placement checks and leaves
        ' _mouseDown as it was.
        If e.button = 1 Then

            _mouseDown = False


        End If

        ' All nine flags are cleared first so that results from an earlier release cannot carry
        ' over. trg1, trg2 and trg3 mark which attempt snapped the piece; trd1 and trd2 mark a
        ' confirmed side neighbour and trh1 and trh2 a confirmed neighbour below; trd3 marks a
        ' confirmed side neighbour in the third attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed operands for this piece. Going by the positions checked below, chiffre1g is always
        ' paired with a piece 30 pixels to the left, chiffre1d with a piece 30 pixels to the
        ' right, and chiffre1b with a piece 53 pixels below.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 2

        ' One variable per attempt. The attempts exclude each other (the second needs trg1 = 0,
        ' the third needs trg1 = 0 and trg2 = 0), so at most one calculseul is created per
        ' release.
        Dim haaa As calculseul, hoo As calculseul, buu As calculseul

        ' Candidate neighbours are found by name: triangle1_2 through triangle61_6, even suffixes
        ' only. Each of the 183 names is compared with every control in Panel1, so a name that
        ' matches no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The Top bound also leaves out
                        ' pieces whose top is not above socle1.Top minus one triangle height, so a
                        ' piece at that line or lower cannot serve as the anchor for a snap.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives "coul12_4d". The trailing letter chooses which
                            ' edge of the candidate is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The lookup is keyed by couleur1 and its answer is read from couleur
                            ' right after the call, so couleur1 must be set before each call.
                            couleur_triangle()

                            ' The snap test accepts the piece when it is within 10 pixels, in both
                            ' directions, of the spot 30 pixels right of the candidate. Example: a
                            ' candidate at Left 100, Top 200 targets Left 130; a drop at Left 137,
                            ' Top 195 gives differences 7 and -5, so the piece snaps.
                            If triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10 And triangle48_5.Left - (ctrl.Left + 30) <= 10 And triangle48_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this edge only colour codes 3 and 4 are accepted; any other
                                ' code refuses the drop.
                                If couleur = 3 Or couleur = 4 Then


                                    ' chiffre gets the same key as couleur1, and the value for the
                                    ' "d" edge is read back from chiffred after chiffrage.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact offset because the later
                                    ' neighbour checks compare positions with "=" and would miss a
                                    ' piece that is a few pixels off.
                                    triangle48_5.Top = ctrl.Top
                                    triangle48_5.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, the same Enabled =
                                    ' False test that the scans use to recognise placed pieces.
                                    triangle48_5.Enabled = False

                                    trg1 = 1

                                Else
                                    ' Wrong colour on the touching edge: the piece goes back to
                                    ' triangle48_2's Top and Left and the handler stops before the
                                    ' counter update.
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' With the piece snapped, the second step looks for a placed piece exactly 30 pixels to
        ' its right at the same Top. Neither the 10-pixel tolerance nor the socle1 bound applies
        ' here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The candidate's "g" edge is the one that would touch this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Both coordinates must match exactly. Example: a piece snapped at
                                ' Left 130, Top 200 needs this neighbour at Left 160, Top 200.
                                If triangle48_5.Left + 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                    ' On this side only codes 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second-row operand, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' This refusal comes after the snap disabled the piece, so
                                        ' the piece is re-enabled as well as moved back.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Third step: a placed piece exactly 53 pixels below at the same Left, read on its "h"
        ' edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then

                                    ' Any code from 1 to 4 is accepted on this edge; any other
                                    ' value refuses the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre4h becomes the third-row operand, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check over the odd suffixes 1, 3 and 5. A placed odd-suffix piece at exactly the
        ' same Top and Left refuses the drop. triangle48_5 has an odd suffix and is disabled after
        ' a snap, so the name test keeps it from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' This check runs even when the first attempt did not snap. In that
                            ' case the piece's release position is compared, so a drop exactly on
                            ' top of a placed piece is refused before the other attempts run.
                            If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                triangle48_5.Enabled = True

                                triangle48_5.Top = triangle48_2.Top
                                triangle48_5.Left = triangle48_2.Left
                                triangle48_5.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next
        Next

        'QCM   POSE 2 chiffre multiple 

        If trg1 = 1 Then
            ' A new calculseul is shown and then filled. Timer2 is started and valide.Text set to
            ' "1" each time one is opened.
            haaa = New calculseul
            haaa.Show()
            Timer2.Enabled = True



            valide.Text = "1"


            ' Row 1 pairs the left neighbour's chiffre2d with this piece's chiffre1g, and
            ' operation picks the sign in signe1: 1 "+", 2 "-", 3 "x", 4 ":". For any other value
            ' of operation, row 1's operands and sign are left unset.
            If operation = 1 Then

                haaa.chiffre1.Text = chiffre2d
                haaa.chiffre2.Text = chiffre1g
                haaa.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value is placed first. Example: chiffre2d = 3 and
                ' chiffre1g = 7 put 7 in chiffre1 and 3 in chiffre2. Equal values take the Else
                ' branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    haaa.chiffre1.Text = chiffre2d
                    haaa.chiffre2.Text = chiffre1g
                Else
                    haaa.chiffre1.Text = chiffre1g
                    haaa.chiffre2.Text = chiffre2d
                End If
                haaa.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2 with equal chance, and that chooses which operand comes first for "x".
                Randomize()
                mul = Int(2 * Rnd + 1)

                If mul = 1 Then
                    haaa.chiffre1.Text = chiffre2d
                    haaa.chiffre2.Text = chiffre1g
                Else
                    haaa.chiffre1.Text = chiffre1g
                    haaa.chiffre2.Text = chiffre2d
                End If
                haaa.signe1.Text = "x"

            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then
                    haaa.chiffre1.Text = chiffre2d
                    haaa.chiffre2.Text = chiffre1g
                Else
                    haaa.chiffre1.Text = chiffre1g
                    haaa.chiffre2.Text = chiffre2d
                End If
                haaa.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right neighbour was confirmed. It pairs chiffre3g with
            ' chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    haaa.chiffre3.Text = chiffre3g
                    haaa.chiffre4.Text = chiffre1d
                    haaa.signe2.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        haaa.chiffre3.Text = chiffre3g
                        haaa.chiffre4.Text = chiffre1d
                    Else
                        haaa.chiffre3.Text = chiffre1d
                        haaa.chiffre4.Text = chiffre3g
                    End If
                    haaa.signe2.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd + 1)


                    If mul = 1 Then
                        haaa.chiffre3.Text = chiffre3g
                        haaa.chiffre4.Text = chiffre1d
                    Else
                        haaa.chiffre3.Text = chiffre1d
                        haaa.chiffre4.Text = chiffre3g
                    End If
                    haaa.signe2.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        haaa.chiffre3.Text = chiffre3g
                        haaa.chiffre4.Text = chiffre1d
                    Else
                        haaa.chiffre3.Text = chiffre1d
                        haaa.chiffre4.Text = chiffre3g
                    End If
                    haaa.signe2.Text = ":"

                End If

            End If
            ' Row 3 is filled only when the neighbour below was confirmed, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    haaa.chiffre5.Text = chiffre4h
                    haaa.chiffre6.Text = chiffre1b
                    haaa.signe3.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then
                        haaa.chiffre5.Text = chiffre4h
                        haaa.chiffre6.Text = chiffre1b
                    Else
                        haaa.chiffre5.Text = chiffre1b
                        haaa.chiffre6.Text = chiffre4h
                    End If
                    haaa.signe3.Text = "-"

                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int(2 * Rnd + 1)


                    If mul = 1 Then
                        haaa.chiffre5.Text = chiffre4h
                        haaa.chiffre6.Text = chiffre1b
                    Else
                        haaa.chiffre5.Text = chiffre1b
                        haaa.chiffre6.Text = chiffre4h
                    End If
                    haaa.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then
                        haaa.chiffre5.Text = chiffre4h
                        haaa.chiffre6.Text = chiffre1b
                    Else
                        haaa.chiffre5.Text = chiffre1b
                        haaa.chiffre6.Text = chiffre4h
                    End If
                    haaa.signe3.Text = ":"

                End If
            End If

            ' No right neighbour: row 2 shows "/" and its answer box resultat2 is disabled, so
            ' nothing can be entered there.
            If trd1 = 0 Then
                haaa.chiffre3.Text = "/"
                haaa.chiffre4.Text = "/"
                haaa.resultat2.Text = "/"
                haaa.resultat2.Enabled = False

            End If

            ' The same for row 3 when no neighbour below was confirmed.
            If trh1 = 0 Then
                haaa.chiffre5.Text = "/"
                haaa.chiffre6.Text = "/"
                haaa.resultat3.Text = "/"
                haaa.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, that is when the calculseul
            ' has a single row.
            If trd1 = 0 And trh1 = 0 Then
                haaa.total.Text = "/"
                haaa.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the two m labels of each active row show nombrechiffre
            ' followed by " x". Labels of rows set to "/" are left untouched.
            If chiffremultiple = 1 Then

                haaa.m1.Text = nombrechiffre & " " & "x"
                haaa.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    haaa.m3.Text = nombrechiffre & " " & "x"
                    haaa.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    haaa.m5.Text = nombrechiffre & " " & "x"
                    haaa.m6.Text = nombrechiffre & " " & "x"
                End If


            End If

        End If

        ' Second attempt, reached only when the first did not snap. The piece is tested against
        ' the spot 30 pixels left of each placed even-suffix piece, reading that candidate's "g"
        ' edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 100, Top 200 targets Left 70; a
                                ' drop at Left 62, Top 208 gives differences -8 and 8, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10 And triangle48_5.Left - (ctrl.Left - 30) <= 10 And triangle48_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 and 4 are accepted, the same set used for the
                                    ' right-side neighbour in the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle48_5.Top = ctrl.Top
                                        triangle48_5.Left = ctrl.Left - 30
                                        triangle48_5.Enabled = False

                                        trg2 = 1
                                        ' Only this attempt sets gauche.
                                        gauche = 1
                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Next, a placed piece exactly 30 pixels left of the snapped piece at the same Top,
            ' read on its "d" edge; codes 3 or 4 confirm it.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: a piece snapped at Left 70, Top 200 needs this
                                    ' neighbour at Left 40, Top 200.
                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour check is the same as in the first attempt: exact offset 53,
            ' codes 1 to 4, result in chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap test as before, now against the snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                    triangle48_5.Enabled = True

                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            'QCM   POSE 2 chiffre multiple 

            If trg2 = 1 Then

                ' This calculseul pairs chiffre2g (the piece on the right) with chiffre1d in row
                ' 1, chiffre3d (the piece on the left) with chiffre1g in row 2, and chiffre4h (the
                ' piece below) with chiffre1b in row 3.
                hoo = New calculseul
                hoo.Show()
                Timer2.Enabled = True


                valide.Text = "1"


                If operation = 1 Then

                    hoo.chiffre1.Text = chiffre2g
                    hoo.chiffre2.Text = chiffre1d
                    hoo.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        hoo.chiffre1.Text = chiffre2g
                        hoo.chiffre2.Text = chiffre1d
                    Else
                        hoo.chiffre1.Text = chiffre1d
                        hoo.chiffre2.Text = chiffre2g
                    End If
                    hoo.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd + 1)


                    If mul = 1 Then
                        hoo.chiffre1.Text = chiffre2g
                        hoo.chiffre2.Text = chiffre1d
                    Else
                        hoo.chiffre1.Text = chiffre1d
                        hoo.chiffre2.Text = chiffre2g
                    End If
                    hoo.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        hoo.chiffre1.Text = chiffre2g
                        hoo.chiffre2.Text = chiffre1d
                    Else
                        hoo.chiffre1.Text = chiffre1d
                        hoo.chiffre2.Text = chiffre2g
                    End If
                    hoo.signe1.Text = ":"

                End If

                ' Row 2 appears only when the left neighbour was confirmed; ordering rules match
                ' row 1.
                If trd2 = 1 Then

                    If operation = 1 Then

                        hoo.chiffre3.Text = chiffre3d
                        hoo.chiffre4.Text = chiffre1g
                        hoo.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            hoo.chiffre3.Text = chiffre3d
                            hoo.chiffre4.Text = chiffre1g
                        Else
                            hoo.chiffre3.Text = chiffre1g
                            hoo.chiffre4.Text = chiffre3d
                        End If
                        hoo.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd + 1)


                        If mul = 1 Then
                            hoo.chiffre3.Text = chiffre3d
                            hoo.chiffre4.Text = chiffre1g
                        Else
                            hoo.chiffre3.Text = chiffre1g
                            hoo.chiffre4.Text = chiffre3d
                        End If
                        hoo.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            hoo.chiffre3.Text = chiffre3d
                            hoo.chiffre4.Text = chiffre1g
                        Else
                            hoo.chiffre3.Text = chiffre1g
                            hoo.chiffre4.Text = chiffre3d
                        End If
                        hoo.signe2.Text = ":"

                    End If
                End If
                ' Row 3 appears only when the neighbour below was confirmed.
                If trh2 = 1 Then

                    If operation = 1 Then

                        hoo.chiffre5.Text = chiffre4h
                        hoo.chiffre6.Text = chiffre1b
                        hoo.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            hoo.chiffre5.Text = chiffre4h
                            hoo.chiffre6.Text = chiffre1b
                        Else
                            hoo.chiffre5.Text = chiffre1b
                            hoo.chiffre6.Text = chiffre4h
                        End If
                        hoo.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd + 1)


                        If mul = 1 Then
                            hoo.chiffre5.Text = chiffre4h
                            hoo.chiffre6.Text = chiffre1b
                        Else
                            hoo.chiffre5.Text = chiffre1b
                            hoo.chiffre6.Text = chiffre4h
                        End If
                        hoo.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            hoo.chiffre5.Text = chiffre4h
                            hoo.chiffre6.Text = chiffre1b
                        Else
                            hoo.chiffre5.Text = chiffre1b
                            hoo.chiffre6.Text = chiffre4h
                        End If
                        hoo.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are filled with "/" and their answer boxes disabled, as in the
                ' first attempt.
                If trd2 = 0 Then
                    hoo.chiffre3.Text = "/"
                    hoo.chiffre4.Text = "/"
                    hoo.resultat2.Text = "/"
                    hoo.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    hoo.chiffre5.Text = "/"
                    hoo.chiffre6.Text = "/"
                    hoo.resultat3.Text = "/"
                    hoo.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    hoo.total.Text = "/"
                    hoo.total.Enabled = False

                End If

                ' The m labels follow the same rule as in the first attempt: rows 2 and 3 get them
                ' only when their flag is 1.
                If chiffremultiple = 1 Then

                    hoo.m1.Text = nombrechiffre & " " & "x"
                    hoo.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        hoo.m3.Text = nombrechiffre & " " & "x"
                        hoo.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh2 = 1 Then
                        hoo.m5.Text = nombrechiffre & " " & "x"
                        hoo.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If

        End If

        ' Third attempt, reached only when neither sideways attempt snapped. The piece is tested
        ' against the spot 53 pixels above each placed even-suffix piece, reading that candidate's
        ' "h" edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: a candidate at Left 100, Top 200 targets Top 147; a
                                ' drop at Left 95, Top 152 gives 152 - 200 + 53 = 5 and 95 - 100 =
                                ' -5, so the piece snaps to Top 147, Left 100.
                                If triangle48_5.Top - ctrl.Top + 53 <= 10 And triangle48_5.Top - ctrl.Top + 53 >= -10 And triangle48_5.Left - (ctrl.Left) <= 10 And triangle48_5.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh


                                        ' The piece snaps exactly 53 pixels above the candidate so
                                        ' that the side checks, which compare with "=", line up.
                                        triangle48_5.Top = ctrl.Top - 53
                                        triangle48_5.Left = ctrl.Left
                                        triangle48_5.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Side neighbours of the raised piece: first one 30 pixels to the left, read on its
            ' "d" edge (codes 3 or 4), then one 30 pixels to the right, read on its "g" edge
            ' (codes 1 or 4). Either one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' A confirmed piece on the right stores chiffre3g; a wrong code on either side refuses
            ' the whole drop.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle48_5.Left + 30 = ctrl3.Left And triangle48_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap test, against the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then
                                    triangle48_5.Enabled = True

                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Row 1 of this calculseul pairs chiffre2h, from the piece 53 pixels below, with
            ' chiffre1b. Row 2 pairs chiffre3d with chiffre1g when trd3 is 1, and row 3 depends on
            ' trh3.
            If trg3 = 1 Then

                buu = New calculseul
                buu.Show()
                Timer2.Enabled = True


                valide.Text = "1"

                If operation = 1 Then

                    buu.chiffre1.Text = chiffre2h
                    buu.chiffre2.Text = chiffre1b
                    buu.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger value first for "-" and ":", as in the other attempts.
                    If chiffre2h > chiffre1b Then
                        buu.chiffre1.Text = chiffre2h
                        buu.chiffre2.Text = chiffre1b
                    Else
                        buu.chiffre1.Text = chiffre1b
                        buu.chiffre2.Text = chiffre2h
                    End If
                    buu.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd + 1)

                    If mul = 1 Then
                        buu.chiffre1.Text = chiffre2h
                        buu.chiffre2.Text = chiffre1b
                    Else
                        buu.chiffre1.Text = chiffre1b
                        buu.chiffre2.Text = chiffre2h
                    End If
                    buu.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        buu.chiffre1.Text = chiffre2h
                        buu.chiffre2.Text = chiffre1b
                    Else
                        buu.chiffre1.Text = chiffre1b
                        buu.chiffre2.Text = chiffre2h
                    End If
                    buu.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        buu.chiffre3.Text = chiffre3d
                        buu.chiffre4.Text = chiffre1g
                        buu.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            buu.chiffre3.Text = chiffre3d
                            buu.chiffre4.Text = chiffre1g
                        Else
                            buu.chiffre3.Text = chiffre1g
                            buu.chiffre4.Text = chiffre3d
                        End If
                        buu.signe2.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd + 1)


                        If mul = 1 Then
                            buu.chiffre3.Text = chiffre3d
                            buu.chiffre4.Text = chiffre1g
                        Else
                            buu.chiffre3.Text = chiffre1g
                            buu.chiffre4.Text = chiffre3d
                        End If
                        buu.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            buu.chiffre3.Text = chiffre3d
                            buu.chiffre4.Text = chiffre1g
                        Else
                            buu.chiffre3.Text = chiffre1g
                            buu.chiffre4.Text = chiffre3d
                        End If
                        buu.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then

                        buu.chiffre5.Text = chiffre4h
                        buu.chiffre6.Text = chiffre1b
                        buu.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            buu.chiffre5.Text = chiffre4h
                            buu.chiffre6.Text = chiffre1b
                        Else
                            buu.chiffre5.Text = chiffre1b
                            buu.chiffre6.Text = chiffre4h
                        End If
                        buu.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd + 1)


                        If mul = 1 Then
                            buu.chiffre5.Text = chiffre4h
                            buu.chiffre6.Text = chiffre1b
                        Else
                            buu.chiffre5.Text = chiffre1b
                            buu.chiffre6.Text = chiffre4h
                        End If
                        buu.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            buu.chiffre5.Text = chiffre4h
                            buu.chiffre6.Text = chiffre1b
                        Else
                            buu.chiffre5.Text = chiffre1b
                            buu.chiffre6.Text = chiffre4h
                        End If
                        buu.signe3.Text = ":"

                    End If
                End If

                ' Rows without a confirmed neighbour get "/" and a disabled answer box; total is
                ' disabled only when both are missing.
                If trd3 = 0 Then
                    buu.chiffre3.Text = "/"
                    buu.chiffre4.Text = "/"
                    buu.resultat2.Text = "/"
                    buu.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    buu.chiffre5.Text = "/"
                    buu.chiffre6.Text = "/"
                    buu.resultat3.Text = "/"
                    buu.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    buu.total.Text = "/"
                    buu.total.Enabled = False

                End If

                ' m labels for the active rows, as in the other attempts.
                If chiffremultiple = 1 Then

                    buu.m1.Text = nombrechiffre & " " & "x"
                    buu.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        buu.m3.Text = nombrechiffre & " " & "x"
                        buu.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        buu.m5.Text = nombrechiffre & " " & "x"
                        buu.m6.Text = nombrechiffre & " " & "x"
                    End If


                End If

            End If

        End If


        ' The counter goes up once per successful snap. Every refusal path returned earlier, so a
        ' refused drop never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped and nothing refused the drop: the piece goes back to triangle48_2's Top
        ' and Left, and Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_5.Top = triangle48_2.Top
            triangle48_5.Left = triangle48_2.Left
        End If
    End Sub

End Class
