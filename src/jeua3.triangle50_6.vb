' Handles the mouse release on the piece triangle50_6. A right button swaps it for triangle50_1;
' any other button makes it try to snap beside a placed piece (a control whose Enabled is False),
' first to that piece's right, then its left, then under it. Each link needs an allowed colour
' code from couleur_triangle for the touching side, and takes that side's number from chiffred,
' chiffreg or chiffreb after chiffrage runs. After a snap, exact-position lookups find more
' neighbours, an overlap sends the piece back, and a new calculseul form lists one operation per
' touching pair. Successful drops raise compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over the piece, so the whole placement check below is redone on each
    ''' drop; button values 2 and 1 get special handling, and any other value goes straight to the
    ''' placement checks.
    ''' </summary>
    Private Sub triangle50_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_6.MouseUpEvent
        ' A right release cancels this piece: triangle50_1 takes its place on screen and is raised
        ' above other controls, and nothing is snapped, opened or counted.
        If e.button = 2 Then
            triangle50_6.Visible = False
            triangle50_1.Visible = True
            triangle50_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; the placement checks below still run for every
        ' button except the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 so that the tests after each search only see links found
        ' during this drop. trg1, trg2 and trg3 mark which of the three attachment modes
        ' succeeded, and the trd and trh flags of the same number mark the extra neighbours found
        ' in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers carried on the three sides of this piece; each is paired with the number
        ' read from the side of the piece it touches. For example, chiffre1g = 2 is shown beside
        ' the d-side number of the anchor this piece snaps to in mode 1.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 6

        ' Mode 1 snaps the piece to the right of a placed piece. It tries every name triangleA_B
        ' with A from 1 to 61 and B in 1, 3, 5, and for each name scans Panel1.Controls for a
        ' control of that name, so a name with no control behind it is simply skipped.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by Name only and the loop does not stop at a match, so each
                ' drop checks all 183 candidate names against every control in Panel1.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must already be placed (Enabled False), and the drop
                        ' only counts while this piece's Top is above socle1.Top minus the height
                        ' of triangle1_1.
                        If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", which names the d side of
                            ' that anchor. couleur is read only after couleur_triangle has run
                            ' with this name set, so keep that order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the slot just right of
                            ' the anchor, at ctrl.Left + 30 and the same Top. For example, an
                            ' anchor at Left 100, Top 200 and a drop at Left 137, Top 195 give
                            ' offsets 7 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle50_6.Top - ctrl.Top <= 10 And triangle50_6.Top - ctrl.Top >= -10 And triangle50_6.Left - (ctrl.Left + 30) <= 10 And triangle50_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour code from 1 to 4 on the anchor's d side is accepted;
                                ' any other value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage is called and chiffred
                                    ' is copied right after, so chiffre2d ends up holding the
                                    ' number for the anchor's d side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snapped position is written back so that the
                                    ' exact-equality neighbour tests that follow compare against
                                    ' it, not against the raw drop point.
                                    triangle50_6.Top = ctrl.Top
                                    triangle50_6.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it pass the same Enabled = False
                                    ' test that the searches use to recognise placed pieces.
                                    triangle50_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece jumps back to triangle50_1's
                                    ' position and the handler stops, so no form opens and the
                                    ' counter is not raised.
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This runs only after a snap, because these lookups need exact coordinates. A placed
        ' piece whose Left is exactly this piece's Left + 30, at the same Top, is the neighbour on
        ' the right, and its g side is the one checked.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, no height test against socle1 is applied
                            ' to neighbours.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality, not a tolerance: a neighbour even one pixel off this
                                ' position is ignored.
                                If triangle50_6.Left + 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                                    ' The right neighbour's g side accepts only codes 1 and 4;
                                    ' chiffre3g is then paired with this piece's chiffre1d. A
                                    ' mismatch undoes the snap and re-enables the piece, so it no
                                    ' longer counts as placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        triangle50_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly 53 pixels higher at the same Left. Its b side must
        ' carry code 3 or 4, and chiffre4b is then paired with chiffre1h; any other code undoes
        ' the snap.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        triangle50_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a placed piece with suffix 2, 4 or 6 at exactly this position sends the
        ' piece back. The name test excludes triangle50_6 itself, which has suffix 6 and, once
        ' disabled, would otherwise match its own position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then
                                triangle50_6.Enabled = True
                                triangle50_6.Top = triangle50_1.Top
                                triangle50_6.Left = triangle50_1.Left
                                triangle50_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise is built only when mode 1 snapped. A new calculseul form is shown on each
        ' such drop and its fields are filled after Show: row 1 holds the anchor pair, row 2 the
        ' right neighbour and row 3 the piece above.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves row 1 of the form as it was built.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d ' nombre de gauche
                calculseul1.chiffre2.Text = chiffre1g ' nombre du milieu
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first so the difference is not negative.
                ' With chiffre2d = 3 and chiffre1g = 2 the row reads 3 - 2; on a tie the else
                ' branch puts chiffre1g first, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d ' nombre de gauche
                    calculseul1.chiffre2.Text = chiffre1g ' nombre du milieu
                Else
                    calculseul1.chiffre1.Text = chiffre1g ' nombre de gauche
                    calculseul1.chiffre2.Text = chiffre2d 'nombre du milieu
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds
                ' and only decides which factor is written first. Randomize reseeds from the
                ' system timer before each draw.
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
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger number first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d ' nombre de gauche
                    calculseul1.chiffre2.Text = chiffre1g ' nombre du milieu
                Else
                    calculseul1.chiffre1.Text = chiffre1g ' nombre de gauche
                    calculseul1.chiffre2.Text = chiffre2d ' nombre du milieu
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the right neighbour was found. It pairs chiffre3g with
            ' chiffre1d, using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' A tie goes to the else branch, which writes chiffre1d first.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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

            ' Row 3 pairs chiffre4b from the piece above with chiffre1h under the same ordering
            ' rules.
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
                ElseIf operation = 4 Then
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
            ' A row with no neighbour shows "/" in both operands and in the result, and its result
            ' box is disabled so it cannot be filled in.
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

            ' The total box is disabled only when both extra rows are empty, leaving row 1 on its
            ' own with no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label made of nombrechiffre
            ' followed by " x". m1 and m2 belong to row 1, which always exists here, while m3 to
            ' m6 follow the row flags.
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

        ' Mode 2 is tried only when mode 1 did not snap. It uses the same scan, but the slot is
        ' left of the anchor at ctrl.Left - 30, and the anchor's g side is the one read.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same drop-height limit against socle1 applies as in mode 1.
                            If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance, now around ctrl.Left - 30. An
                                ' anchor at Left 100 and a drop at Left 75 give an offset of 5, so
                                ' the piece snaps to Left 70.
                                If triangle50_6.Top - ctrl.Top <= 10 And
                            triangle50_6.Top - ctrl.Top >= -10 And triangle50_6.Left - (ctrl.Left - 30) <= 10 And
                            triangle50_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side accepts codes 1 and 4 only; on success
                                    ' chiffre2g is later paired with chiffre1d. gauche is set to 1
                                    ' here but is not read in this handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_6.Top = ctrl.Top
                                        triangle50_6.Left = ctrl.Left - 30
                                        triangle50_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for the neighbour left of the snapped piece, at exactly Left - 30 and the same
            ' Top. Its d side accepts codes 1 to 4, and chiffre3d is then paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for the piece above at Top - 53, as in mode 1, and reuses chiffre4b. A
            ' rejection at this point undoes the snap and re-enables the piece.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in mode 1, checked against the position this mode may have
            ' set.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then
                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for mode 2: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4b with chiffre1h, each ordered by the same rules as
            ' in mode 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g ' nombre de gauche
                    calculseul2.chiffre2.Text = chiffre1d ' nombre du milieu
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g ' nombre de gauche
                        calculseul2.chiffre2.Text = chiffre1d ' nombre du milieu
                    Else
                        calculseul2.chiffre1.Text = chiffre1d ' nombre de gauche
                        calculseul2.chiffre2.Text = chiffre2g ' nombre du milieu
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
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
                    ElseIf operation = 4 Then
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
                    ElseIf operation = 4 Then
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
                ' Empty rows get the same "/" placeholders and disabled boxes as in mode 1.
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

                ' The prefix labels follow the same rules as in mode 1, keyed on trd2 and trh2.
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

        ' Mode 3 runs only when neither side mode snapped. The piece is placed under the anchor,
        ' 53 pixels lower at the same Left, and the anchor's b side is the one read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around Top + 53. An anchor at Top
                                ' 200, Left 100 and a drop at Top 250, Left 104 give offsets -3
                                ' and 4, so the piece snaps to Top 253, Left 100.
                                If triangle50_6.Top - ctrl.Top - 53 <= 10 And
                            triangle50_6.Top - ctrl.Top - 53 >= -10 And triangle50_6.Left - ctrl.Left <= 10 And
                            triangle50_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side accepts codes 3 and 4; chiffre2b is
                                    ' paired with this piece's chiffre1h in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The lowered Top is written back, so the side searches
                                        ' that follow compare against it.
                                        triangle50_6.Top = ctrl.Top + 53
                                        triangle50_6.Left = ctrl.Left
                                        triangle50_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for neighbours beside the piece now under the anchor. The one at Left - 30
            ' must show code 1 to 4 on its d side, and its chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The one at Left + 30 must show code 1 or 4 on its g side, and its chiffre4g is
            ' paired with chiffre1d. In this mode the trh3 flag marks this right-hand neighbour
            ' rather than a piece above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_6.Left + 30 = ctrl3.Left And triangle50_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard, checked against the lowered position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then
                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form for mode 3: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b ' nombre de gauche
                    calculseul3.chiffre2.Text = chiffre1h ' nombre du milieu
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b ' nombre de gauche
                        calculseul3.chiffre2.Text = chiffre1h ' nombre du milieu
                    Else
                        calculseul3.chiffre1.Text = chiffre1h ' nombre de gauche
                        calculseul3.chiffre2.Text = chiffre2b ' nombre du milieu
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 for mode 3 uses the left neighbour's chiffre3d, with the usual ordering
                ' per operation.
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
                    ElseIf operation = 4 Then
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

                ' Row 3 for mode 3 uses the right neighbour's chiffre4g rather than chiffre4b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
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
                    ElseIf operation = 4 Then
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
                ' Empty rows get the same placeholders as in the other modes.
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
        ' No mode snapped, because no placed piece was in range or the drop was too low. The piece
        ' returns to triangle50_1's position and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_6.Top = triangle50_1.Top
            triangle50_6.Left = triangle50_1.Left
        End If

        ' Each drop that ends in a snap, in whichever mode, adds exactly one to compteurtriangle
        ' and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
