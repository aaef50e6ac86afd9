' Handles the release of the draggable triangle19_2 piece on the jeua3 form, which either swaps it
' for another piece or tries to fix it next to a piece already placed in Panel1. Three placements
' are tried in priority order: just right of a placed piece, then just left of one, then just
' below one. The later ones run only when the earlier ones did not snap. After a snap, two more
' passes look for further placed pieces touching the snapped piece and check that their colour
' codes fit. One more pass rejects the drop if it lands exactly on another placed piece. A
' successful drop opens a calculseul form with up to three operations built from the neighbours'
' numbers, and increments the piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "triangle19_2"
    ''' <summary>
    ''' Works entirely through shared form fields (trg*, trd*, trh*, chiffre*, couleur, couleur1,
    ''' chiffre, operation, mul). Their values from a previous drop are overwritten below, so this
    ''' handler must reset them before reading them. A rejected drop returns through Exit Sub with
    ''' the piece sent back to triangle19_1's position, and no form is opened.
    ''' </summary>
    Private Sub triangle19_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_2.MouseUpEvent
        ' The right button swaps in triangle19_3. The handler leaves here, so the placement checks
        ' below do not run for triangle19_2.
        If e.button = 2 Then
            triangle19_2.Visible = False
            triangle19_3.Visible = True
            triangle19_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button value that is not 2 still runs
        ' the placement checks, but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Per-drop result flags. trg1, trg2 and trg3 record which of the three placements snapped.
        ' The trd and trh flags of the same group record whether the second and third neighbours
        ' were found. They are fields, so without this reset a flag from an earlier drop would add
        ' rows to this drop's form.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers for this piece's own sides, named with the same g, d and h letters as the
        ' neighbours' values. Each calculseul row pairs one of them with a neighbour's number, for
        ' example chiffre2d with chiffre1g = 2.
        chiffre1g = 2 : chiffre1d = 2 : chiffre1h = 9
        ' Builds each candidate name from a = 1..61 and the odd suffixes 1, 3 and 5 (183 names),
        ' then looks each one up by scanning all of Panel1's controls. Even-suffixed controls are
        ' never snap targets here; they are only checked later for overlap.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The dropped piece must also
                        ' sit higher than socle1's top minus one triangle height. Otherwise no
                        ' snap in this placement can happen.
                        If Not ctrl.Enabled And triangle19_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters "triangle" and keeps
                            ' the suffix. For example, "triangle5_3" gives "coul5_3d". The
                            ' trailing letter selects which side's colour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and the code reads
                            ' couleur right after the call. Changing this order would test the
                            ' colour of the wrong side or of the wrong piece.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels, in both directions, of the spot 30
                            ' pixels right of the placed piece at the same height. For example,
                            ' with ctrl at Left 100 and Top 200, a drop at Left 137 and Top 195
                            ' passes (7 and -5). A drop at Left 141 fails (11).
                            If triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10 And triangle19_2.Left - (ctrl.Left + 30) <= 10 And triangle19_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's side read here must carry colour code 1 or 4.
                                ' Any other code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side as couleur1. The code then reads
                                    ' chiffred right after chiffrage, and that value becomes the
                                    ' neighbour's operand.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid spot is what lets the neighbour
                                    ' passes below use exact equality instead of a tolerance.
                                    triangle19_2.Top = ctrl.Top
                                    triangle19_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same Not
                                    ' Enabled test these scans use to recognise placed pieces.
                                    triangle19_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece is close enough but the colour does not fit, so it
                                    ' goes back to triangle19_1's position. Leaving at once skips
                                    ' the form and the counter, because trg1 is still 0.
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a second placed piece exactly 30 pixels to the right, at the same Top, of the
        ' snapped piece. The piece's position is exact after the snap, so no tolerance is needed.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' For this neighbour the "g" side's colour is tested, since that
                                ' side faces the snapped piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle19_2.Left + 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                    ' The "g" side must carry code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the snap disabled the piece,
                                        ' so Enabled is restored here. The flags already set are
                                        ' ignored, because the handler leaves before the form and
                                        ' the counter.
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly one row above, 53 pixels higher at the same Left. For
        ' example, with the piece at Top 253, a match needs ctrl3.Top = 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The comparison is exact, so a neighbour counts only if it also
                                ' sits on the same 30 by 53 grid.
                                If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                    ' The "b" side of the piece above must carry code 2 or 4.
                                    ' chiffre4b then pairs with this piece's chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard on the even-suffixed controls. If a placed one sits at exactly the same
        ' Top and Left, the drop is undone even after a successful snap. This pass also runs when
        ' nothing snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test keeps triangle19_2 from matching itself, since its own
                            ' suffix 2 is in the even range scanned here.
                            If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                triangle19_2.Enabled = True
                                triangle19_2.Top = triangle19_1.Top
                                triangle19_2.Left = triangle19_1.Left
                                triangle19_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful drop. It is shown before its
            ' fields are filled, so the values appear on an already visible window.
            Dim opeseul As New calculseul
            opeseul.Show()
            ' operation selects the operator for all three rows. Row 1 pairs the neighbour's
            ' number (chiffre2d) with this piece's chiffre1g. Any operation value other than 1 to
            ' 4 leaves the row's fields unset.
            If operation = 1 Then
                opeseul.chiffre1.Text = chiffre2d
                opeseul.chiffre2.Text = chiffre1g
                opeseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. For example, with chiffre2d 7 and
                ' chiffre1g 2 the row reads 7 - 2. If chiffre2d were 1, it would read 2 - 1.
                If chiffre2d > chiffre1g Then
                    opeseul.chiffre1.Text = chiffre2d
                    opeseul.chiffre2.Text = chiffre1g
                Else
                    opeseul.chiffre1.Text = chiffre1g
                    opeseul.chiffre2.Text = chiffre2d
                End If
                opeseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2 with equal chance. For example, Rnd 0.3 gives
                ' Int(1.6) = 1, and Rnd 0.8 gives Int(2.6) = 2. This chooses at random which
                ' operand is shown first in a multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    opeseul.chiffre1.Text = chiffre2d
                    opeseul.chiffre2.Text = chiffre1g
                Else
                    opeseul.chiffre1.Text = chiffre1g
                    opeseul.chiffre2.Text = chiffre2d
                End If
                opeseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    opeseul.chiffre1.Text = chiffre2d
                    opeseul.chiffre2.Text = chiffre1g
                Else
                    opeseul.chiffre1.Text = chiffre1g
                    opeseul.chiffre2.Text = chiffre2d
                End If
                opeseul.signe1.Text = ":"
            End If
            ' Row 2 exists only if the right-hand neighbour was found. It pairs that neighbour's
            ' chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    opeseul.chiffre3.Text = chiffre3g
                    opeseul.chiffre4.Text = chiffre1d
                    opeseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        opeseul.chiffre3.Text = chiffre3g
                        opeseul.chiffre4.Text = chiffre1d
                    Else
                        opeseul.chiffre3.Text = chiffre1d
                        opeseul.chiffre4.Text = chiffre3g
                    End If
                    opeseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeseul.chiffre3.Text = chiffre3g
                        opeseul.chiffre4.Text = chiffre1d
                    Else
                        opeseul.chiffre3.Text = chiffre1d
                        opeseul.chiffre4.Text = chiffre3g
                    End If
                    opeseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        opeseul.chiffre3.Text = chiffre3g
                        opeseul.chiffre4.Text = chiffre1d
                    Else
                        opeseul.chiffre3.Text = chiffre1d
                        opeseul.chiffre4.Text = chiffre3g
                    End If
                    opeseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 exists only if the piece above was found. It pairs chiffre4b with this piece's
            ' chiffre1h, which is 9.
            If trh1 = 1 Then
                If operation = 1 Then
                    opeseul.chiffre5.Text = chiffre4b
                    opeseul.chiffre6.Text = chiffre1h
                    opeseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        opeseul.chiffre5.Text = chiffre4b
                        opeseul.chiffre6.Text = chiffre1h
                    Else
                        opeseul.chiffre5.Text = chiffre1h
                        opeseul.chiffre6.Text = chiffre4b
                    End If
                    opeseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeseul.chiffre5.Text = chiffre4b
                        opeseul.chiffre6.Text = chiffre1h
                    Else
                        opeseul.chiffre5.Text = chiffre1h
                        opeseul.chiffre6.Text = chiffre4b
                    End If
                    opeseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        opeseul.chiffre5.Text = chiffre4b
                        opeseul.chiffre6.Text = chiffre1h
                    Else
                        opeseul.chiffre5.Text = chiffre1h
                        opeseul.chiffre6.Text = chiffre4b
                    End If
                    opeseul.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" and have their result box disabled.
            If trd1 = 0 Then
                opeseul.chiffre3.Text = "/"
                opeseul.chiffre4.Text = "/"
                opeseul.resultat2.Text = "/"
                opeseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                opeseul.chiffre5.Text = "/"
                opeseul.chiffre6.Text = "/"
                opeseul.resultat3.Text = "/"
                opeseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With one extra row
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                opeseul.total.Text = "/"
                opeseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a label made of
            ' nombrechiffre followed by " x". Row 1 always gets these labels, and rows 2 and 3
            ' only when their neighbour exists.
            If chiffremultiple = 1 Then
                opeseul.m1.Text = nombrechiffre & " x"
                opeseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    opeseul.m3.Text = nombrechiffre & " x"
                    opeseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    opeseul.m5.Text = nombrechiffre & " x"
                    opeseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the first did not snap. The piece fixes itself 30
        ' pixels to the left of a placed piece, so that piece's "g" side is the one tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle19_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance as the first placement, now around ctrl.Left
                                ' - 30. For example, with ctrl at Left 100, drops at Left 60 to 80
                                ' qualify.
                                If triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10 And triangle19_2.Left - (ctrl.Left - 30) <= 10 And triangle19_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_2.Top = ctrl.Top
                                        triangle19_2.Left = ctrl.Left - 30
                                        triangle19_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement.
                                        gauche = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap, the second neighbour is searched exactly 30 pixels to the left. Its
            ' "d" side must carry code 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a piece one row above is the same as in the first placement, and it
            ' also fills chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as before, rerun because the piece may have just moved to a new
            ' exact position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the neighbour's chiffre2g with chiffre1d. Row 2 pairs chiffre3d with
            ' chiffre1g. Row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim opeseul As New calculseul
                opeseul.Show()
                If operation = 1 Then
                    opeseul.chiffre1.Text = chiffre2g
                    opeseul.chiffre2.Text = chiffre1d
                    opeseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        opeseul.chiffre1.Text = chiffre2g
                        opeseul.chiffre2.Text = chiffre1d
                    Else
                        opeseul.chiffre1.Text = chiffre1d
                        opeseul.chiffre2.Text = chiffre2g
                    End If
                    opeseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeseul.chiffre1.Text = chiffre2g
                        opeseul.chiffre2.Text = chiffre1d
                    Else
                        opeseul.chiffre1.Text = chiffre1d
                        opeseul.chiffre2.Text = chiffre2g
                    End If
                    opeseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        opeseul.chiffre1.Text = chiffre2g
                        opeseul.chiffre2.Text = chiffre1d
                    Else
                        opeseul.chiffre1.Text = chiffre1d
                        opeseul.chiffre2.Text = chiffre2g
                    End If
                    opeseul.signe1.Text = ":"
                End If
                ' Row 2 is built from the left-hand neighbour found after the snap. Its ordering
                ' rules match row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        opeseul.chiffre3.Text = chiffre3d
                        opeseul.chiffre4.Text = chiffre1g
                        opeseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the piece above. It uses the same larger-first and random-order
                ' rules.
                If trh2 = 1 Then
                    If operation = 1 Then
                        opeseul.chiffre5.Text = chiffre4b
                        opeseul.chiffre6.Text = chiffre1h
                        opeseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            opeseul.chiffre5.Text = chiffre4b
                            opeseul.chiffre6.Text = chiffre1h
                        Else
                            opeseul.chiffre5.Text = chiffre1h
                            opeseul.chiffre6.Text = chiffre4b
                        End If
                        opeseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeseul.chiffre5.Text = chiffre4b
                            opeseul.chiffre6.Text = chiffre1h
                        Else
                            opeseul.chiffre5.Text = chiffre1h
                            opeseul.chiffre6.Text = chiffre4b
                        End If
                        opeseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            opeseul.chiffre5.Text = chiffre4b
                            opeseul.chiffre6.Text = chiffre1h
                        Else
                            opeseul.chiffre5.Text = chiffre1h
                            opeseul.chiffre6.Text = chiffre4b
                        End If
                        opeseul.signe3.Text = ":"
                    End If
                End If
                ' With the trd2 and trh2 flags, missing rows are blanked as in the first
                ' placement.
                If trd2 = 0 Then
                    opeseul.chiffre3.Text = "/"
                    opeseul.chiffre4.Text = "/"
                    opeseul.resultat2.Text = "/"
                    opeseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    opeseul.chiffre5.Text = "/"
                    opeseul.chiffre6.Text = "/"
                    opeseul.resultat3.Text = "/"
                    opeseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    opeseul.total.Text = "/"
                    opeseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    opeseul.m1.Text = nombrechiffre & " x"
                    opeseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        opeseul.m3.Text = nombrechiffre & " x"
                        opeseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        opeseul.m5.Text = nombrechiffre & " x"
                        opeseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side placement snapped. The piece fixes itself
        ' one row (53 pixels) below a placed piece, so that piece's "b" side is the one tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle19_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is ±10 around the spot 53 pixels below ctrl at the
                                ' same Left. For example, with ctrl at Top 200, drops at Top 243
                                ' to 263 qualify.
                                If triangle19_2.Top - ctrl.Top - 53 <= 10 And triangle19_2.Top - ctrl.Top - 53 >= -10 And triangle19_2.Left - ctrl.Left <= 10 And triangle19_2.Left - ctrl.Left >= -10 Then
                                    ' The "b" side must carry code 2 or 4. The snap then sets Top
                                    ' to exactly ctrl.Top + 53.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_2.Top = ctrl.Top + 53
                                        triangle19_2.Left = ctrl.Left
                                        triangle19_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this placement the second neighbour is the piece exactly 30 pixels to the left.
            ' Its "d" side must carry code 1 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour here is the piece exactly 30 pixels to the right rather than
            ' above. Its "g" side must carry code 3 or 4, and its number goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_2.Left + 30 = ctrl3.Left And triangle19_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard again, rerun after this snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the piece above (chiffre2b) with this piece's chiffre1h. Row 2 pairs
            ' chiffre3d with chiffre1g. Row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim opeseul As New calculseul
                opeseul.Show()
                If operation = 1 Then
                    opeseul.chiffre1.Text = chiffre2b
                    opeseul.chiffre2.Text = chiffre1h
                    opeseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        opeseul.chiffre1.Text = chiffre2b
                        opeseul.chiffre2.Text = chiffre1h
                    Else
                        opeseul.chiffre1.Text = chiffre1h
                        opeseul.chiffre2.Text = chiffre2b
                    End If
                    opeseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeseul.chiffre1.Text = chiffre2b
                        opeseul.chiffre2.Text = chiffre1h
                    Else
                        opeseul.chiffre1.Text = chiffre1h
                        opeseul.chiffre2.Text = chiffre2b
                    End If
                    opeseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        opeseul.chiffre1.Text = chiffre2b
                        opeseul.chiffre2.Text = chiffre1h
                    Else
                        opeseul.chiffre1.Text = chiffre1h
                        opeseul.chiffre2.Text = chiffre2b
                    End If
                    opeseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        opeseul.chiffre3.Text = chiffre3d
                        opeseul.chiffre4.Text = chiffre1g
                        opeseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opeseul.chiffre3.Text = chiffre3d
                            opeseul.chiffre4.Text = chiffre1g
                        Else
                            opeseul.chiffre3.Text = chiffre1g
                            opeseul.chiffre4.Text = chiffre3d
                        End If
                        opeseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4g from the right-hand neighbour, unlike the other two
                ' placements, which use chiffre4b here.
                If trh3 = 1 Then
                    If operation = 1 Then
                        opeseul.chiffre5.Text = chiffre4g
                        opeseul.chiffre6.Text = chiffre1d
                        opeseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            opeseul.chiffre5.Text = chiffre4g
                            opeseul.chiffre6.Text = chiffre1d
                        Else
                            opeseul.chiffre5.Text = chiffre1d
                            opeseul.chiffre6.Text = chiffre4g
                        End If
                        opeseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeseul.chiffre5.Text = chiffre4g
                            opeseul.chiffre6.Text = chiffre1d
                        Else
                            opeseul.chiffre5.Text = chiffre1d
                            opeseul.chiffre6.Text = chiffre4g
                        End If
                        opeseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            opeseul.chiffre5.Text = chiffre4g
                            opeseul.chiffre6.Text = chiffre1d
                        Else
                            opeseul.chiffre5.Text = chiffre1d
                            opeseul.chiffre6.Text = chiffre4g
                        End If
                        opeseul.signe3.Text = ":"
                    End If
                End If
                ' With the trd3 and trh3 flags, missing rows are blanked as in the other
                ' placements.
                If trd3 = 0 Then
                    opeseul.chiffre3.Text = "/"
                    opeseul.chiffre4.Text = "/"
                    opeseul.resultat2.Text = "/"
                    opeseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    opeseul.chiffre5.Text = "/"
                    opeseul.chiffre6.Text = "/"
                    opeseul.resultat3.Text = "/"
                    opeseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    opeseul.total.Text = "/"
                    opeseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    opeseul.m1.Text = nombrechiffre & " x"
                    opeseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        opeseul.m3.Text = nombrechiffre & " x"
                        opeseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        opeseul.m5.Text = nombrechiffre & " x"
                        opeseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement snapped, so the piece goes back to triangle19_1's position and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_2.Top = triangle19_1.Top
            triangle19_2.Left = triangle19_1.Left
        End If
        ' Only a successful placement that passed every check reaches this point, because every
        ' rejection leaves through Exit Sub earlier. The running count is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
#End Region
End Class
