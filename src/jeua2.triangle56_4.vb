' Handles the mouse release of the draggable tile triangle56_4 on Panel1. It tries to snap the
' tile beside a placed piece (a disabled control) and checks the colour codes on the touching
' sides. If they fit, it opens a calculseul form with one arithmetic row per touching neighbour.
' Three passes are tried in order: the tile 30 to the right of a placed piece, then 30 to its
' left, then 53 below it, and each pass runs only if the earlier ones snapped nothing. The passes
' share form fields: couleur1 or chiffre is set before calling couleur_triangle or chiffrage, and
' the result is read back from couleur or chiffred/chiffreg/chiffreb. A rejected colour or an
' overlap puts the tile back at triangle56_1's position and ends the handler, while a successful
' drop bumps compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole handler runs on the UI thread and rewrites shared form fields such as trg1..trh3,
    ''' couleur1, couleur, chiffre and the chiffre2x/3x/4x operands, so any other handler reading
    ''' them sees the values from the latest release.
    ''' </summary>
    Private Sub triangle56_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_4.MouseUpEvent

        ' A right-button release swaps in triangle56_5 for this tile. The placement checks below do
        ' not run.
        If e.button = 2 Then
            triangle56_4.Visible = False
            triangle56_5.Visible = True
            triangle56_5.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears the shared _mouseDown flag. A release of any other button
        ' except the right one (for example the middle button) still runs every placement check
        ' below without clearing it.
        If e.button = 1 Then
            _mouseDown = False

        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed operand values belonging to this tile, one per side key (g, d, h). Each is paired
        ' with the value read from a neighbour's matching key when the calculseul rows are filled.
        ' For example, chiffre2d from a neighbour is shown against chiffre1g = 4.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 2

        ' First pass scans every name triangle1_1 through triangle61_5 with odd suffixes 1, 3 and
        ' 5, which is 183 names. For each name it walks all of Panel1.Controls to find the
        ' control, so the cost is names times controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls



                    If ctrl.Name = triangle Then

                        ' A disabled control counts as an already placed piece in every scan here.
                        ' The height test only lets the tile snap while its Top is above
                        ' socle1.Top by at least one tile height (triangle1_1.Height), so a drop
                        ' near or below that line skips this pass.
                        If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 returns the a_b
                            ' suffix; the length 12 only caps it. For example, "triangle7_3" gives
                            ' "7_3", so couleur1 becomes "coul7_3d", and couleur_triangle is then
                            ' expected to leave that key's code in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window of ±10 on both axes around the spot 30 to the right of
                            ' the placed piece. For example, with ctrl at Left 100, Top 200 and
                            ' the tile dropped at Left 137, Top 195, the gaps are 137 − 130 = 7
                            ' and 195 − 200 = −5. Both fall inside the window, so the tile snaps
                            ' to Left 130, Top 200.
                            If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left + 30) <= 10 And triangle56_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 3 and 4 are accepted on this side. Any other code
                                ' sends the tile back to triangle56_1's spot and leaves the
                                ' handler at once, so no later pass or form runs.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre and fills chiffred, which
                                    ' is copied straight away into chiffre2d. The next chiffrage
                                    ' call overwrites chiffred, so the copy must come first.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle56_4.Top = ctrl.Top
                                    triangle56_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. It also makes the
                                    ' tile match its own name in the overlap scans below, which is
                                    ' why those scans exclude "triangle56_4". The loops keep
                                    ' running after a match, so a later control inside the window
                                    ' can replace chiffre2d or reject the drop.
                                    triangle56_4.Enabled = False
                                    trg1 = 1
                                Else

                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' Once snapped in pass one, the code looks for a second placed piece exactly 30 further
        ' right at the same Top. There is no tolerance here because the tile now sits on exact
        ' coordinates, and it reads that piece's "g" key.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle56_4.Left + 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are accepted here. A rejection must re-enable
                                    ' the tile, because it was disabled when it snapped, and an
                                    ' enabled tile is what marks it as loose again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's value is stored in chiffre3g and later
                                        ' paired with this tile's chiffre1d in the second row of
                                        ' the result form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third neighbour check for pass one: a placed piece exactly 53 above the tile (ctrl3.Top
        ' = tile Top − 53) at the same Left. Its "b" key must give code 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared by pass one and pass two. Both pair
                                        ' it with chiffre1h in the third result row.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard run after pass one whether or not it snapped. It looks at even-suffix
        ' names (_2, _4, _6), and if a disabled one sits at exactly the tile's position, the tile
        ' is re-enabled, sent back to triangle56_1's spot, and the handler exits before any result
        ' form opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Without the name test, the tile would match itself once it is
                            ' disabled and sitting at its snapped position, and every successful
                            ' drop would be undone.
                            If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                triangle56_4.Enabled = True
                                triangle56_4.Top = triangle56_1.Top
                                triangle56_4.Left = triangle56_1.Left
                                triangle56_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds a new calculseul form for each successful pass-one drop and shows it before
        ' filling it in. Nothing here closes earlier instances, so each accepted drop adds another
        ' window.
        If trg1 = 1 Then

            Dim tusseul As New calculseul
            tusseul.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first row's operands and sign unset on the new form.
            If operation = 1 Then
                tusseul.chiffre1.Text = chiffre2d
                tusseul.chiffre2.Text = chiffre1g
                tusseul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" and ":", the larger value is written first. For example, chiffre2d = 7
                ' against chiffre1g = 4 shows 7 − 4, and chiffre2d = 2 shows 4 − 2. Equal values
                ' fall to the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    tusseul.chiffre1.Text = chiffre2d
                    tusseul.chiffre2.Text = chiffre1g
                Else
                    tusseul.chiffre1.Text = chiffre1g
                    tusseul.chiffre2.Text = chiffre2d
                End If

                tusseul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the timer on every use. Rnd returns values in [0,1), so 2
                ' * Rnd() + 1 lies in [1,3) and Int yields 1 or 2 with about equal chance, which
                ' randomly picks the operand order for "x".
                Randomize()

                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    tusseul.chiffre1.Text = chiffre2d
                    tusseul.chiffre2.Text = chiffre1g
                Else
                    tusseul.chiffre1.Text = chiffre1g
                    tusseul.chiffre2.Text = chiffre2d
                End If

                tusseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    tusseul.chiffre1.Text = chiffre2d
                    tusseul.chiffre2.Text = chiffre1g
                Else
                    tusseul.chiffre1.Text = chiffre1g
                    tusseul.chiffre2.Text = chiffre2d
                End If
                tusseul.signe1.Text = ":"

            End If

            ' The second row is filled only when the exact right-hand neighbour matched. It uses
            ' the same operation rules as the first row, with chiffre3g paired with chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    tusseul.chiffre3.Text = chiffre3g
                    tusseul.chiffre4.Text = chiffre1d
                    tusseul.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        tusseul.chiffre3.Text = chiffre3g
                        tusseul.chiffre4.Text = chiffre1d
                    Else
                        tusseul.chiffre3.Text = chiffre1d
                        tusseul.chiffre4.Text = chiffre3g
                    End If

                    tusseul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tusseul.chiffre3.Text = chiffre3g
                        tusseul.chiffre4.Text = chiffre1d
                    Else
                        tusseul.chiffre3.Text = chiffre1d
                        tusseul.chiffre4.Text = chiffre3g
                    End If

                    tusseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        tusseul.chiffre3.Text = chiffre3g
                        tusseul.chiffre4.Text = chiffre1d
                    Else
                        tusseul.chiffre3.Text = chiffre1d
                        tusseul.chiffre4.Text = chiffre3g
                    End If
                    tusseul.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the neighbour above (chiffre4b) with this tile's chiffre1h under
            ' the same operation rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    tusseul.chiffre5.Text = chiffre4b
                    tusseul.chiffre6.Text = chiffre1h
                    tusseul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        tusseul.chiffre5.Text = chiffre4b
                        tusseul.chiffre6.Text = chiffre1h
                    Else
                        tusseul.chiffre5.Text = chiffre1h
                        tusseul.chiffre6.Text = chiffre4b
                    End If

                    tusseul.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tusseul.chiffre5.Text = chiffre4b
                        tusseul.chiffre6.Text = chiffre1h
                    Else
                        tusseul.chiffre5.Text = chiffre1h
                        tusseul.chiffre6.Text = chiffre4b
                    End If

                    tusseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        tusseul.chiffre5.Text = chiffre4b
                        tusseul.chiffre6.Text = chiffre1h
                    Else
                        tusseul.chiffre5.Text = chiffre1h
                        tusseul.chiffre6.Text = chiffre4b
                    End If
                    tusseul.signe3.Text = ":"

                End If
            End If

            ' Rows with no neighbour show "/" in both operands and in the result box, and the
            ' result box is disabled so it cannot be typed into.
            If trd1 = 0 Then

                tusseul.chiffre3.Text = "/"
                tusseul.chiffre4.Text = "/"
                tusseul.resultat2.Text = "/"
                tusseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                tusseul.chiffre5.Text = "/"
                tusseul.chiffre6.Text = "/"
                tusseul.resultat3.Text = "/"
                tusseul.resultat3.Enabled = False
            End If


            ' The total box is disabled only when both optional rows are missing, leaving just the
            ' first row to answer.
            If trd1 = 0 And trh1 = 0 Then

                tusseul.total.Text = "/"
                tusseul.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each filled row gets a nombrechiffre & " x" prefix on
            ' both operands. Rows left as "/" get no prefix because of the trd1/trh1 tests.
            If chiffremultiple = 1 Then

                tusseul.m1.Text = nombrechiffre & " x"
                tusseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    tusseul.m3.Text = nombrechiffre & " x"
                    tusseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    tusseul.m5.Text = nombrechiffre & " x"
                    tusseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second pass, tried only if pass one snapped nothing. The target spot is 30 to the left
        ' of a placed piece (ctrl.Left − 30), and the key read is that piece's "g" side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 window as pass one, mirrored. For example, with ctrl at
                                ' Left 100 and the tile at Left 75, the gap is 75 − 70 = 5, so the
                                ' tile snaps to Left 70.
                                If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left - 30) <= 10 And triangle56_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 1 to 4 are accepted. On success, gauche is set to 1 as
                                    ' well as trg2, and it is not reset at the top of this
                                    ' handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_4.Top = ctrl.Top
                                        triangle56_4.Left = ctrl.Left - 30
                                        triangle56_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        ' The tile is still enabled in this branch unless an
                                        ' earlier control in the same scan snapped it, so it is
                                        ' only moved back before the handler exits.
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Exact neighbour 30 further left at the same Top. Its "d" key must give code 3 or 4,
            ' and the value goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            ' The tile was disabled by the snap, so the rejection
                                            ' re-enables it to mark it as loose again.
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Neighbour exactly 53 above at the same Left, read through its "b" key with codes 2
            ' or 4 accepted. This is the same geometry and codes as the pass-one check.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for pass two. It runs even when pass two snapped nothing, but in that
            ' case it can only trigger if the loose tile happens to sit exactly on a placed
            ' even-suffix piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Result form for a pass-two drop. Row one pairs chiffre2g with chiffre1d, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h, with
            ' the same sign, ordering and "/" rules as pass one.
            If trg2 = 1 Then

                Dim tuddseul As New calculseul
                tuddseul.Show()
                If operation = 1 Then
                    tuddseul.chiffre1.Text = chiffre2g
                    tuddseul.chiffre2.Text = chiffre1d
                    tuddseul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' "-" puts the larger value first. For example, chiffre2g = 3 against
                    ' chiffre1d = 3 takes the Else branch and shows 3 − 3.
                    If chiffre2g > chiffre1d Then
                        tuddseul.chiffre1.Text = chiffre2g
                        tuddseul.chiffre2.Text = chiffre1d
                    Else
                        tuddseul.chiffre1.Text = chiffre1d
                        tuddseul.chiffre2.Text = chiffre2g
                    End If

                    tuddseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tuddseul.chiffre1.Text = chiffre2g
                        tuddseul.chiffre2.Text = chiffre1d
                    Else
                        tuddseul.chiffre1.Text = chiffre1d
                        tuddseul.chiffre2.Text = chiffre2g
                    End If

                    tuddseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        tuddseul.chiffre1.Text = chiffre2g
                        tuddseul.chiffre2.Text = chiffre1d
                    Else
                        tuddseul.chiffre1.Text = chiffre1d
                        tuddseul.chiffre2.Text = chiffre2g
                    End If
                    tuddseul.signe1.Text = ":"

                End If

                ' The second row is filled only if the exact left neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        tuddseul.chiffre3.Text = chiffre3d
                        tuddseul.chiffre4.Text = chiffre1g
                        tuddseul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            tuddseul.chiffre3.Text = chiffre3d
                            tuddseul.chiffre4.Text = chiffre1g
                        Else
                            tuddseul.chiffre3.Text = chiffre1g
                            tuddseul.chiffre4.Text = chiffre3d
                        End If

                        tuddseul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tuddseul.chiffre3.Text = chiffre3d
                            tuddseul.chiffre4.Text = chiffre1g
                        Else
                            tuddseul.chiffre3.Text = chiffre1g
                            tuddseul.chiffre4.Text = chiffre3d
                        End If

                        tuddseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tuddseul.chiffre3.Text = chiffre3d
                            tuddseul.chiffre4.Text = chiffre1g
                        Else
                            tuddseul.chiffre3.Text = chiffre1g
                            tuddseul.chiffre4.Text = chiffre3d
                        End If
                        tuddseul.signe2.Text = ":"

                    End If
                End If

                ' The third row is filled only if the neighbour 53 above matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        tuddseul.chiffre5.Text = chiffre4b
                        tuddseul.chiffre6.Text = chiffre1h
                        tuddseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            tuddseul.chiffre5.Text = chiffre4b
                            tuddseul.chiffre6.Text = chiffre1h
                        Else
                            tuddseul.chiffre5.Text = chiffre1h
                            tuddseul.chiffre6.Text = chiffre4b
                        End If

                        tuddseul.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tuddseul.chiffre5.Text = chiffre4b
                            tuddseul.chiffre6.Text = chiffre1h
                        Else
                            tuddseul.chiffre5.Text = chiffre1h
                            tuddseul.chiffre6.Text = chiffre4b
                        End If

                        tuddseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            tuddseul.chiffre5.Text = chiffre4b
                            tuddseul.chiffre6.Text = chiffre1h
                        Else
                            tuddseul.chiffre5.Text = chiffre1h
                            tuddseul.chiffre6.Text = chiffre4b
                        End If
                        tuddseul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows and the total are blanked and disabled, exactly as for the pass-one
                ' form.
                If trd2 = 0 Then

                    tuddseul.chiffre3.Text = "/"
                    tuddseul.chiffre4.Text = "/"
                    tuddseul.resultat2.Text = "/"
                    tuddseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    tuddseul.chiffre5.Text = "/"
                    tuddseul.chiffre6.Text = "/"
                    tuddseul.resultat3.Text = "/"
                    tuddseul.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then

                    tuddseul.total.Text = "/"
                    tuddseul.total.Enabled = False

                End If


                ' The nombrechiffre prefix is added only to rows that hold real operands.
                If chiffremultiple = 1 Then

                    tuddseul.m1.Text = nombrechiffre & " x"
                    tuddseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        tuddseul.m3.Text = nombrechiffre & " x"
                        tuddseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        tuddseul.m5.Text = nombrechiffre & " x"
                        tuddseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' 'conditions pour que le triangle revienne dans le tas
        If trg1 = 0 And trg2 = 0 Then

            ' Third pass, tried only if neither earlier pass snapped. The target is 53 below a
            ' placed piece at the same Left, and that piece's "b" key must give code 2 or 4. For
            ' example, with ctrl at Top 200 and the tile at Top 260, the gap is 260 − 200 − 53 =
            ' 7, so the tile snaps to Top 253.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_4.Top - ctrl.Top - 53 <= 10 And triangle56_4.Top - ctrl.Top - 53 >= -10 And triangle56_4.Left - ctrl.Left <= 10 And triangle56_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The value read here goes into chiffre2b, which becomes
                                        ' row one of this pass's form, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle56_4.Top = ctrl.Top + 53
                                        triangle56_4.Left = ctrl.Left
                                        triangle56_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' The tile was never disabled in this branch, so it is
                                        ' only moved back to triangle56_1's spot before exiting.
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After a pass-three snap, an exact neighbour 30 to the left at the same Top is read
            ' through its "d" key, with codes 3 or 4 accepted. Its value goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Exact neighbour 30 to the right at the same Top, read through its "g" key with codes
            ' 1 to 4 accepted. Its value goes to chiffre4g, which is set only by this pass.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle56_4.Left + 30 = ctrl3.Left And triangle56_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg


                                            trh3 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for pass three, with the same even-suffix scan and self-exclusion as
            ' before.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Result form for a pass-three drop. Row one pairs chiffre2b with chiffre1h, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim tuddgseul As New calculseul
                tuddgseul.Show()
                If operation = 1 Then
                    tuddgseul.chiffre1.Text = chiffre2b
                    tuddgseul.chiffre2.Text = chiffre1h
                    tuddgseul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        tuddgseul.chiffre1.Text = chiffre2b
                        tuddgseul.chiffre2.Text = chiffre1h
                    Else
                        tuddgseul.chiffre1.Text = chiffre1h
                        tuddgseul.chiffre2.Text = chiffre2b
                    End If

                    tuddgseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tuddgseul.chiffre1.Text = chiffre2b
                        tuddgseul.chiffre2.Text = chiffre1h
                    Else
                        tuddgseul.chiffre1.Text = chiffre1h
                        tuddgseul.chiffre2.Text = chiffre2b
                    End If

                    tuddgseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        tuddgseul.chiffre1.Text = chiffre2b
                        tuddgseul.chiffre2.Text = chiffre1h
                    Else
                        tuddgseul.chiffre1.Text = chiffre1h
                        tuddgseul.chiffre2.Text = chiffre2b
                    End If
                    tuddgseul.signe1.Text = ":"

                End If

                ' The second row depends on the left neighbour found in this pass.
                If trd3 = 1 Then

                    If operation = 1 Then
                        tuddgseul.chiffre3.Text = chiffre3d
                        tuddgseul.chiffre4.Text = chiffre1g
                        tuddgseul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            tuddgseul.chiffre3.Text = chiffre3d
                            tuddgseul.chiffre4.Text = chiffre1g
                        Else
                            tuddgseul.chiffre3.Text = chiffre1g
                            tuddgseul.chiffre4.Text = chiffre3d
                        End If

                        tuddgseul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tuddgseul.chiffre3.Text = chiffre3d
                            tuddgseul.chiffre4.Text = chiffre1g
                        Else
                            tuddgseul.chiffre3.Text = chiffre1g
                            tuddgseul.chiffre4.Text = chiffre3d
                        End If

                        tuddgseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tuddgseul.chiffre3.Text = chiffre3d
                            tuddgseul.chiffre4.Text = chiffre1g
                        Else
                            tuddgseul.chiffre3.Text = chiffre1g
                            tuddgseul.chiffre4.Text = chiffre3d
                        End If
                        tuddgseul.signe2.Text = ":"

                    End If
                End If
                ' The third row depends on the right neighbour found in this pass.
                If trh3 = 1 Then

                    If operation = 1 Then
                        tuddgseul.chiffre5.Text = chiffre4g
                        tuddgseul.chiffre6.Text = chiffre1d
                        tuddgseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            tuddgseul.chiffre5.Text = chiffre4g
                            tuddgseul.chiffre6.Text = chiffre1d
                        Else
                            tuddgseul.chiffre5.Text = chiffre1d
                            tuddgseul.chiffre6.Text = chiffre4g
                        End If

                        tuddgseul.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tuddgseul.chiffre5.Text = chiffre4g
                            tuddgseul.chiffre6.Text = chiffre1d
                        Else
                            tuddgseul.chiffre5.Text = chiffre1d
                            tuddgseul.chiffre6.Text = chiffre4g
                        End If

                        tuddgseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            tuddgseul.chiffre5.Text = chiffre4g
                            tuddgseul.chiffre6.Text = chiffre1d
                        Else
                            tuddgseul.chiffre5.Text = chiffre1d
                            tuddgseul.chiffre6.Text = chiffre4g
                        End If
                        tuddgseul.signe3.Text = ":"

                    End If
                End If

                ' Empty rows and the total are blanked and disabled just as in the first two
                ' forms.
                If trd3 = 0 Then

                    tuddgseul.chiffre3.Text = "/"
                    tuddgseul.chiffre4.Text = "/"
                    tuddgseul.resultat2.Text = "/"
                    tuddgseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    tuddgseul.chiffre5.Text = "/"
                    tuddgseul.chiffre6.Text = "/"
                    tuddgseul.resultat3.Text = "/"
                    tuddgseul.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then

                    tuddgseul.total.Text = "/"
                    tuddgseul.total.Enabled = False

                End If


                ' The nombrechiffre prefix follows the same rule as before: only rows with
                ' operands get it.
                If chiffremultiple = 1 Then

                    tuddgseul.m1.Text = nombrechiffre & " x"
                    tuddgseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tuddgseul.m3.Text = nombrechiffre & " x"
                        tuddgseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        tuddgseul.m5.Text = nombrechiffre & " x"
                        tuddgseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        'retour du triangle au milieu s'il ne va nul part 

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' None of the three passes snapped, so the loose tile goes back to triangle56_1's
            ' position. Reaching here with a snap flag set means every check passed.
            triangle56_4.Top = triangle56_1.Top
            triangle56_4.Left = triangle56_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            ' The counter rises once per accepted drop, even if several neighbours matched, and
            ' compteur shows the new value.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
