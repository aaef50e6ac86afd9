' Handles the release of a dragged triangle tile on Panel1. It tries to lay the tile against a
' tile already laid (a disabled one), checks every other edge the tile touches, and on success
' opens a new calculseul form with one arithmetic row per matched edge pair. Three modes are tried
' in turn: snapping 30 px to the right of a laid tile, 30 px to its left, or 53 px below it. Each
' mode is followed by neighbour checks and an overlap test. Edge checks set couleur1 before
' calling couleur_triangle and then read couleur; edge values set chiffre before calling chiffrage
' and then read chiffred, chiffreg or chiffreb. The trg, trd and trh flags record which edges
' matched and decide which form rows are filled and which are blanked with "/". A rejected edge
' sends the tile back to triangle1_1's position, and a successful placement adds one to
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over this tile. A right release (button 2) swaps the tile for
    ''' triangle1_3 and returns. Every other button value goes on to the placement logic below.
    ''' </summary>
    Private Sub triangle1_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_2.MouseUpEvent
        ' The right button hides this tile and brings triangle1_3 forward in its place. The
        ' placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle1_2.Visible = False
            triangle1_3.Visible = True
            triangle1_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button except the right one still
        ' reaches the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on each release. trg1, trg2 and trg3 record which mode snapped
        ' the tile. The trd and trh flags of that mode record whether its second and third edges
        ' matched, and these flags alone decide which rows the form gets.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own edge values are 3 on g, 6 on d and 5 on h. The exercises pair g with a
        ' neighbour's d edge, d with a neighbour's g edge, and h with the b edge of the tile
        ' above.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 5
        ' First mode: look for a laid tile that this one was dropped just to the right of. Names
        ' are built as triangle<a>_<b>, with a from 1 to 61 and b 1, 3 or 5, which makes 183
        ' names. Each name is matched by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid from position 9 skips the eight letters of "triangle". For triangle12_3 it
                ' yields "12_3", so couleur1 becomes "coul12_3d". The length 12 only caps the
                ' slice.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count, because this handler disables a tile when it
                        ' lays it. The Top bound stops drops close to socle1 from snapping. For
                        ' example, with socle1.Top 500 and a triangle1_1 height of 53, the tile's
                        ' Top must be less than 447.
                        If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every laid candidate, before the distance
                            ' test. This means couleur always describes the last candidate
                            ' examined, which is the one the test below uses.
                            couleur_triangle()
                            ' The snap target is 30 px right of the candidate at the same Top, and
                            ' the drop must be within 10 px of it on both axes. Example: a
                            ' candidate at Left 100, Top 200 with a drop at Left 138, Top 195
                            ' gives offsets 8 and -5, so the tile snaps to Left 130, Top 200.
                            If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left + 30) <= 10 And triangle1_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge accepts only couleur 1 or 4. Any other
                                ' value rejects the whole drop at once, even if another candidate
                                ' elsewhere would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its d value is taken from
                                    ' chiffred straight away into chiffre2d. Row one of the form
                                    ' reads chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot is needed because the neighbour
                                    ' checks below compare positions with strict equality, with no
                                    ' 10 px tolerance.
                                    triangle1_2.Top = ctrl.Top
                                    triangle1_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as laid. Because of that, the
                                    ' overlap test further down must exclude this tile by name,
                                    ' and any rollback after this point must set Enabled back to
                                    ' True.
                                    triangle1_2.Enabled = False
                                    ' The loops continue after a snap. Any remaining candidate is
                                    ' then tested against the snapped position rather than the
                                    ' original drop point.
                                    trg1 = 1
                                Else
                                    ' Rejection before the tile is laid only needs a move back to
                                    ' triangle1_1's position. Exit Sub also skips the form and the
                                    ' counter.
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge for mode 1: a laid tile exactly 30 px to the right must present a g edge
        ' that agrees with this tile's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For example, for triangle7_5 this gives "coul7_5g".
                                ' couleur_triangle is again called for every laid tile, whether or
                                ' not it is adjacent.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the tile has just been snapped
                                ' to a whole position.
                                If triangle1_2.Left + 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                    ' g edges accept couleur 2 or 4, where d edges accept 1 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired in row two with chiffre1d, this
                                        ' tile's own d value.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already disabled by the snap, so rollback
                                        ' must re-enable it as well as move it. Otherwise it would
                                        ' stay laid while sitting at triangle1_1's position.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge for mode 1: the tile directly above, whose b edge faces this tile's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A tile exactly 53 px higher at the same Left touches this tile's
                                ' top, and its b edge must match.
                                If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then
                                    ' b edges accept couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h, the value 5, in row
                                        ' three.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as for the g edge: move back
                                        ' and re-enable, since the tile is already laid.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test. It runs even when mode 1 did not snap, so a drop landing exactly on a laid
        ' tile exits here before modes 2 and 3 are tried. Only tiles with suffix 2, 4 or 6 are
        ' checked. This tile carries suffix 2 and may just have been disabled, which is why its
        ' own name is excluded.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                ' Undoes any snap: the tile is re-enabled and returned to
                                ' triangle1_1. The Exit Sub skips the form and the counter.
                                triangle1_2.Enabled = True
                                triangle1_2.Top = triangle1_1.Top
                                triangle1_2.Left = triangle1_1.Left
                                triangle1_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Mode 1 succeeded. Row one is always filled because trg1 is 1, while rows two and three
        ' depend on trd1 and trh1.
        If trg1 = 1 Then
            ' A new form is created for every successful drop. The local variable has the same
            ' name as its type, so the members below all refer to this instance.
            Dim calculseul As New calculseul
            calculseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            valide.Text = "1"
            ' operation chooses the sign. For 1 (+), the neighbour's value comes first. For 2 (-)
            ' and 4 (:), the larger value goes first: chiffre2d 8 against chiffre1g 3 reads 8 - 3,
            ' and chiffre2d 2 reads 3 - 2. For 3 (x) the order is random. Any other value leaves
            ' the row as the form set it.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Equal values fall to the Else branch, which puts chiffre1g first. The row
                    ' reads the same either way.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else
                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd returns a value from 0 up
                        ' to but not including 1, so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd
                        ' 0.73 gives Int(2.46) = 2, which puts this tile's own value first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If
                        calculseul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else
                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If
                            calculseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row two is filled only when the right-hand neighbour's g edge matched. It pairs
            ' chiffre3g with this tile's d value of 6.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' This applies the larger-first rule to chiffre3g and chiffre1d. Example:
                        ' 2 against 6 reads 6 - 2 or 6 : 2.
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d
                        Else
                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g
                        End If
                        calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' The generator is reseeded again, so each x row draws its own operand
                            ' order independently of row one.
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row three is filled only when the tile above matched. It pairs its b value,
            ' chiffre4b, with this tile's h value of 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre4b 9 against chiffre1h 5 reads 9 - 5 for subtraction or
                        ' 9 : 5 for division.
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Rows without a matched edge are never filled above. Here their operands and answer
            ' box are set to "/" and the answer box is disabled, so it cannot be typed into.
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
            ' The total box is blanked and disabled only when both extra rows are missing. One
            ' extra matched row is enough to keep it.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row's operands get a multiplier label:
            ' nombrechiffre 3 gives "3 x". Labels for blanked rows keep whatever the form set.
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
        ' Second mode, tried only when mode 1 did not snap. The drop is matched to the spot 30 px
        ' left of a laid tile, whose g edge must agree with this tile's d edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100, Top 200 with a drop at Left
                                ' 65, Top 207 gives offsets -5 and 7. Both are within 10, so the
                                ' tile snaps to Left 70, Top 200.
                                If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left - 30) <= 10 And triangle1_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d, the value 6, in row
                                        ' one of this mode.
                                        chiffre2g = chiffreg
                                        triangle1_2.Top = ctrl.Top
                                        triangle1_2.Left = ctrl.Left - 30
                                        triangle1_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode.
                                        gauche = 1
                                    Else
                                        ' The tile is not disabled yet at this point, so sending
                                        ' it back is enough.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second edge for mode 2: a laid tile exactly 30 px to the left, whose d edge meets
            ' this tile's g edge and must have couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g, the value 3, in
                                            ' row two.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The tile was laid by the snap, so rollback
                                            ' re-enables it as well.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third edge for mode 2: the tile exactly 53 px above, tested as in mode 1. Its result
            ' goes to chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' This is the same laid-tile rollback as for the left
                                            ' neighbour.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap test as after mode 1. If mode 2 did not snap either, a drop
            ' exactly on a laid tile with suffix 2, 4 or 6 still cancels here, before mode 3 runs.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2 form: row one pairs chiffre2g with d value 6, row two pairs chiffre3d with g
            ' value 3, and row three pairs chiffre4b with h value 5.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                valide.Text = "1"
                ' The sign and ordering rules are those of mode 1. For example, subtraction with
                ' chiffre2g 4 and chiffre1d 6 reads 6 - 4.
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculseul.chiffre1.Text = chiffre2g
                            calculseul.chiffre2.Text = chiffre1d
                        Else
                            calculseul.chiffre1.Text = chiffre1d
                            calculseul.chiffre2.Text = chiffre2g
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul.chiffre1.Text = chiffre2g
                                    calculseul.chiffre2.Text = chiffre1d
                                Else
                                    calculseul.chiffre1.Text = chiffre1d
                                    calculseul.chiffre2.Text = chiffre2g
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two is filled only when the left neighbour's d edge matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Larger first, so that chiffre3d 1 against chiffre1g 3 reads 3 - 1.
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row three is filled only when the tile above matched. It uses the same pairing
                ' as mode 1's third row.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul.chiffre5.Text = chiffre4b
                                calculseul.chiffre6.Text = chiffre1h
                            Else
                                calculseul.chiffre5.Text = chiffre1h
                                calculseul.chiffre6.Text = chiffre4b
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Rows without a match are blanked and their answer boxes disabled, using this
                ' mode's own flags.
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
                ' The total box is blanked only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in mode 1, keyed on trd2 and trh2.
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
        ' Third mode, tried only when neither side snap happened: the tile goes directly under a
        ' laid tile, whose b edge must meet this tile's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical window is a Top difference of 43 to 62 px (52 + 10
                                ' at the top end, 53 - 10 at the bottom end), with Left within 10
                                ' px. Example: candidate Top 200 and drop Top 258 give 6 and 5, so
                                ' the tile snaps to Top 253.
                                If triangle1_2.Top - ctrl.Top - 52 <= 10 And triangle1_2.Top - ctrl.Top - 53 >= -10 And triangle1_2.Left - ctrl.Left <= 10 And triangle1_2.Left - ctrl.Left >= -10 Then
                                    ' b edges accept couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h, the value 5, in row
                                        ' one.
                                        chiffre2b = chiffreb
                                        triangle1_2.Top = ctrl.Top + 53
                                        triangle1_2.Left = ctrl.Left
                                        triangle1_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The tile is not laid yet, so moving it back is enough.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this mode the neighbour 30 px to the left is checked through its d edge. Its
            ' result goes to trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour 30 px to the right is checked through its g edge, and its result is
            ' stored in trh3 and chiffre4g. So in this mode row three holds a side pair, not a
            ' vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_2.Left + 30 = ctrl3.Left And triangle1_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' Rollback for the laid tile: move it back and
                                            ' re-enable it.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test for mode 3. When no mode snapped, a drop exactly on a laid tile still
            ' exits here, before the final return to triangle1_1.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3 form: row one pairs chiffre2b with h value 5, row two pairs chiffre3d with g
            ' value 3, and row three pairs chiffre4g with d value 6.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                valide.Text = "1"
                ' Example: operation 2 with chiffre2b 7 and chiffre1h 5 reads 7 - 5.
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul.chiffre1.Text = chiffre2b
                            calculseul.chiffre2.Text = chiffre1h
                        Else
                            calculseul.chiffre1.Text = chiffre1h
                            calculseul.chiffre2.Text = chiffre2b
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul.chiffre1.Text = chiffre2b
                                    calculseul.chiffre2.Text = chiffre1h
                                Else
                                    calculseul.chiffre1.Text = chiffre1h
                                    calculseul.chiffre2.Text = chiffre2b
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Here trh3 means the right-hand neighbour matched. Its g value, chiffre4g, is
                ' paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Example: chiffre4g 2 against chiffre1d 6 reads 6 - 2 or 6 : 2.
                            If chiffre4g > chiffre1d Then
                                calculseul.chiffre5.Text = chiffre4g
                                calculseul.chiffre6.Text = chiffre1d
                            Else
                                calculseul.chiffre5.Text = chiffre1d
                                calculseul.chiffre6.Text = chiffre4g
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' The blanking rules are those of the other modes, driven by trd3 and trh3.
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
                ' Multiplier labels are set for row one and for each matched row of this mode.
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
        ' No mode snapped, either because the drop was not near a laid tile or because it was too
        ' close to socle1. The tile was never disabled on this path, so only its position is
        ' reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_2.Top = triangle1_1.Top
            triangle1_2.Left = triangle1_1.Left
        End If
        ' At most one of the three flags can be 1, because modes 2 and 3 run only when earlier
        ' modes did not snap. A placement therefore adds exactly one to compteurtriangle, and
        ' compteur shows the new count. Early exits above never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
