' Handles the mouse release on the triangle27_4 puzzle piece of the jeua3 form. It tries to snap
' the piece next to a piece already placed in Panel1, checks through couleur_triangle that the
' touching sides match, and on any mismatch sends the piece back to triangle27_1's position. Three
' placements are tried in order: to the right of a placed piece, to its left, then directly below
' it. A snap in one attempt, recorded in trg1, trg2 or trg3, stops the later attempts. Each
' attempt then looks for further exact neighbours and rejects the drop if an even-suffixed placed
' piece already sits on the same spot. Otherwise it opens a new calculseul form showing one
' arithmetic row per touching side, built from operation, chiffremultiple and nombrechiffre, and
' increments compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle27_4. couleur_triangle and chiffrage are driven
    ''' through fields: the code sets couleur1 or chiffre just before each call and reads couleur,
    ''' chiffred, chiffreg or chiffreb just after it. That order must be kept, because every later
    ''' call reuses the same fields.
    ''' </summary>
    Private Sub triangle27_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_4.MouseUpEvent
        ' The right button swaps this piece for triangle27_5, drawn on top. The placement checks
        ' below do not run for triangle27_4 afterwards.
        If e.button = 2 Then
            triangle27_4.Visible = False
            triangle27_5.Visible = True
            triangle27_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button except the right one, which
        ' already left above, still runs all the placement checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record a snap in the first, second or third attempt. trd and trh
        ' with the same digit record the two extra neighbours found after that snap. All nine are
        ' cleared on every release because the branch choices and the counter update below read
        ' them, and leftovers from an earlier drop would pick the wrong branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's three sides. Each calculation row pairs one of them with
        ' the value read from a neighbour's touching side. For example, in the first attempt
        ' chiffre2d goes with chiffre1g, chiffre3g with chiffre1d and chiffre4b with chiffre1h.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 7
        ' First attempt: snap to the right of a placed piece. Names are rebuilt as "triangle" & a
        ' & "_" & b for a = 1 to 61 and b = 1, 3, 5, giving 183 names, and each name is compared
        ' with every control in Panel1. So only odd-suffixed pieces can be snap partners here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, since a snapped piece is disabled, as this
                        ' one is below. The Top test requires the dropped piece to sit more than
                        ' one triangle1_1 height above socle1, so a drop at or too near the base
                        ' never snaps in this attempt.
                        If ctrl.Enabled = False And triangle27_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", which is the candidate's
                            ' d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance test: the piece's Top must be within 10 pixels of the
                            ' candidate's Top, and its Left within 10 of the candidate's Left +
                            ' 30. Example: a candidate at Left 100, Top 200 and a drop at Left
                            ' 135, Top 205 give offsets 5 and 5, so the piece snaps to Left 130,
                            ' Top 200.
                            If triangle27_4.Top - ctrl.Top <= 10 And triangle27_4.Top - ctrl.Top >= -10 And triangle27_4.Left - (ctrl.Left + 30) <= 10 And triangle27_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 on the candidate's d side accepts the piece.
                                ' Any other value sends the piece back to triangle27_1's position
                                ' and leaves the handler, with no calculation form and no count.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is copied at once into chiffre2d because the
                                    ' neighbour lookups below call chiffrage again and overwrite
                                    ' the shared outputs.
                                    chiffre2d = chiffred
                                    triangle27_4.Top = ctrl.Top
                                    triangle27_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which lets these same
                                    ' scans find it when other pieces are dropped later. The loops
                                    ' keep running after a match, so if two candidates are in
                                    ' range, the last one in name order decides the position and
                                    ' chiffre2d.
                                    triangle27_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' After a right snap, look for a placed piece exactly 30 pixels further right at the same
        ' Top. Equality is exact here, with no tolerance, because the piece's Top and Left were
        ' just copied from a placed control's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is read. couleur 2 or 4 accepts it;
                                ' anything else undoes the snap, re-enables the piece and leaves
                                ' the handler.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_4.Left + 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculation row together with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed piece exactly 53 pixels above. Its b side must have couleur 1 or 4,
        ' and its value goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top - 53 = ctrl3.Top means the other piece's Top is 53 smaller,
                                ' so it sits directly above with the same Left. Example: the piece
                                ' at Top 253 matches a control at Top 200.
                                If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check over even-suffixed names (_2, _4, _6): a disabled one at exactly the same
        ' Top and Left rejects the drop. The name test skips triangle27_4 itself, which is
        ' even-suffixed and may have just been disabled by the snap. The check runs before
        ' calculseul is created, so a rejected drop never opens a form.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                triangle27_4.Enabled = True
                                triangle27_4.Top = triangle27_1.Top
                                triangle27_4.Left = triangle27_1.Left
                                triangle27_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Reached only after every check above passed. A new calculseul instance is created for
        ' each successful drop and filled from the values gathered by the lookups.
        If trg1 = 1 Then

            Dim calculseul As New calculseul
            calculseul.Show()

            ' operation selects the sign for every row. With 1 the neighbour's value goes first,
            ' with 2 and 4 the larger of the pair goes first, and with 3 the order is random. Any
            ' other value leaves chiffre1, chiffre2 and signe1 unassigned by this code.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2d = 9 and chiffre1g = 4 the row reads 9 - 4; with chiffre2d = 3 it
                ' reads 4 - 3. Equal values take the Else branch, which shows the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with roughly equal chance. For example, Rnd = 0.7 gives 2.4, so mul = 2 and
                ' chiffre1g is written first. Randomize reseeds from the system timer before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second row is filled only if the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same sign and order rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a piece sits directly above, pairing chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" in both operands and the result, and their
            ' resultat box is disabled. total is disabled only when both extra rows are missing,
            ' leaving just the first row active.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of the first row and of each filled extra
            ' row get nombrechiffre followed by " x". For example, nombrechiffre = 3 gives "3 x".
            ' Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, tried only when the first did not snap: the piece goes to the left of a
        ' placed piece, at Left - 30. The candidate's g side must have couleur 2 or 4. Example: a
        ' candidate at Left 100 and a drop at Left 65 give 65 - 70 = -5, within tolerance, so the
        ' piece moves to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_4.Top - ctrl.Top <= 10 And triangle27_4.Top - ctrl.Top >= -10 And triangle27_4.Left - (ctrl.Left - 30) <= 10 And triangle27_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the partner's value for the first row,
                                        ' where it is paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle27_4.Top = ctrl.Top
                                        triangle27_4.Left = ctrl.Left - 30
                                        triangle27_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, look for a placed piece exactly 30 pixels further left. Its d
            ' side needs couleur 3 or 4, and its value becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same 53-pixel check for a piece directly above as in the first attempt, again
            ' filling chiffre4b and requiring couleur 1 or 4 on its b side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_4.Top - 53 = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as after the first attempt, again placed before the form is
            ' created so a rejected drop opens nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for a left snap: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The sign, the larger-first rule for 2 and 4, and the
            ' random order for 3 follow the first attempt.
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' As in the first attempt, rows without a found neighbour show "/", and total is
                ' disabled only if both extra rows are missing.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The m labels follow trd2 and trh2 here, so only rows filled by this attempt get
                ' the nombrechiffre prefix.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side snapped: the piece goes directly below a placed
        ' piece. Its Top must be within 10 of the candidate's Top + 53, and its Left within 10 of
        ' the candidate's Left. Example: a candidate at Top 200 and a drop at Top 258 give 258 -
        ' 200 - 53 = 5, so the piece snaps to Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's b side is read, and it must have couleur 1
                                ' or 4 to accept the piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle27_4.Top - ctrl.Top - 53 <= 10 And triangle27_4.Top - ctrl.Top - 53 >= -10 And triangle27_4.Left - ctrl.Left <= 10 And triangle27_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle27_4.Top = ctrl.Top + 53
                                        triangle27_4.Left = ctrl.Left
                                        triangle27_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Below a snap, the neighbour 30 pixels to the left is checked through its d side,
            ' which needs couleur 3 or 4; its value becomes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_4.Left - 30 = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour 30 pixels to the right is checked through its g side, which needs
            ' couleur 2 or 4; its value becomes chiffre4g. This attempt has no 53-pixel lookup, so
            ' trh3 depends on this right-hand neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle27_4.Left + 30 = ctrl3.Left And triangle27_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap rejection against even-suffixed placed pieces, run before any form is
            ' created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for a below snap: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d, with the same sign and order rules as the other attempts.
            If trg3 = 1 Then


                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are shown as "/" and disabled, exactly as in the other
                ' two attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' When no attempt snapped, the piece returns to triangle27_1's position. It remains
        ' enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_4.Top = triangle27_1.Top
            triangle27_4.Left = triangle27_1.Left
        End If

        ' At most one of the three trg flags can be 1, since each later attempt runs only when the
        ' earlier ones did not snap. Every drop that passes all rejections therefore adds exactly
        ' one to compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
