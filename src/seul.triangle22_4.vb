' Handles the mouse release of the draggable piece triangle22_4 on the form seul. A right click
' swaps it for triangle22_5. Any other release tries to snap the piece next to a disabled,
' odd-numbered triangle in Panel1, which is how this handler marks a piece that has been placed,
' and checks the colour codes of the sides that touch. Placement is tried in a fixed order: to the
' right of a piece, then to its left, then below it. Each branch then probes the piece's other
' sides for more neighbours and stores their numbers in the chiffre* fields. The shared trg*, trd*
' and trh* flags carry which sides matched into the step that opens a calculseul form and fills up
' to three operand lines according to operation. A wrong colour or an overlap sends the piece back
' to triangle22_1's coordinates, and a successful placement increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

#Region "triangle22_4"
    ''' <summary>
    ''' Runs on every mouse-up over triangle22_4. In the tests below, e.button is 1 for the left
    ''' button and 2 for the right one, as in the usual ActiveX button values; any other value falls
    ''' through to the placement logic without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle22_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
        Handles triangle22_4.MouseUpEvent

        ' A right click does no placement at all: it hides this piece and shows triangle22_5 at
        ' the front instead.
        If e.button = 2 Then
            triangle22_4.Visible = False
            triangle22_5.Visible = True
            ' BringToFront draws triangle22_5 above its sibling controls; the Exit Sub that
            ' follows skips all placement for this click.
            triangle22_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release ends the drag state. The placement checks below run for any
            ' button other than 2.
            _mouseDown = False
        End If

        ' Clear all nine match flags before probing. Each group (1, 2, 3) belongs to one placement
        ' branch: trg marks the snap itself, trd the neighbour for line two and trh the neighbour
        ' for line three. Later tests such as trg1 = 0 rely on these being zero at the start of
        ' every release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        '***************************
        '  triangle à droite
        '***************************


        '---------------
        ' ch2g
        '---------------

        chiffre1g = 2
        ' chiffre1g, chiffre1d and chiffre1h are this piece's own numbers for its g, d and h
        ' sides. Each is later paired with the number read from whichever neighbour touches that
        ' side.
        chiffre1d = 5
        chiffre1h = 6

        ' First branch: look for a placed piece whose right-hand slot (30 px to its right, same
        ' Top) lies within 10 px of the drop point. Only the odd suffixes 1, 3 and 5 are scanned,
        ' so triangle22_4, with its even suffix, is never its own neighbour here. The scan does
        ' not stop after a match.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Builds names such as triangle7_3. A name with no matching control is never found
                ' and has no effect.
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is looked up among Panel1.Controls, so only controls placed
                ' directly in Panel1 can act as neighbours.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as neighbours, and only while the dropped
                        ' piece is above socle1.Top minus triangle1_1.Height. A drop lower than
                        ' that never snaps and ends with the reset to triangle22_1's coordinates
                        ' at the bottom.
                        If ctrl.Enabled = False And triangle22_4.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle7_3 gives coul7_3d, the key for that neighbour's d side. The
                            ' key is placed in couleur1 before couleur_triangle is called, and
                            ' couleur is then tested against the codes this side accepts.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance test: both offsets from the slot (ctrl.Left + 30,
                            ' ctrl.Top) must lie in -10..10. For a neighbour at Left 100, Top 200,
                            ' a drop at Left 137, Top 195 gives offsets 7 and -5 and snaps to 130,
                            ' 200. A drop at Left 142 gives an offset of 12 and does not snap.
                            If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 _
                            And triangle22_4.Left - (ctrl.Left + 30) <= 10 And triangle22_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d side accepts codes 3 or 4. Code 4 is accepted on every side
                                ' in this handler, 1 only on b sides and 2 only on g sides. A
                                ' wrong code inside the snap range rejects the drop at once, so
                                ' the left and below branches are never tried.
                                If couleur = 3 Or couleur = 4 Then

                                    ' The same side key is passed to chiffrage. The code then
                                    ' takes chiffred as that side's number and keeps it as the
                                    ' first operand of line one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snap exactly to the slot, because the neighbour probes that
                                    ' follow use exact equality (Left ± 30, Top - 53) against this
                                    ' position.
                                    triangle22_4.Top = ctrl.Top
                                    triangle22_4.Left = ctrl.Left + 30

                                    ' Disabling the piece is what marks it as placed for the
                                    ' disabled tests in this handler, including the overlap check
                                    ' further down.
                                    triangle22_4.Enabled = False

                                    ' trg1 = 1 selects this branch. It enables the two neighbour
                                    ' probes below, keeps the other two branches from running and
                                    ' later triggers the counter.
                                    trg1 = 1
                                Else
                                    ' Rejection sends the piece back to triangle22_1's coordinates
                                    ' and leaves Enabled unchanged. All flags are still zero, so
                                    ' nothing is counted.
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next

            Next

        Next

        '-------------------------------------------
        ' ch3g
        '-------------------------------------------

        If trg1 = 1 Then
            ' Second line of the first branch: with the piece snapped, look for another placed
            ' piece exactly 30 px to its right at the same Top. There is no tolerance here, so
            ' only a piece sitting precisely on that slot counts.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' That neighbour touches this piece with its g side, so the key
                                ' ends in g, for example coul7_3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle22_4.Left + 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then

                                    ' A g side accepts codes 2 or 4. A mismatch here also undoes
                                    ' the snap: the piece is moved back and re-enabled, because it
                                    ' was disabled when it snapped.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' This number is the first operand of line two and is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next
        End If

        '------------------------------------------------------
        ' ch4b
        '------------------------------------------------------

        If trg1 = 1 Then
            ' Third line: look for a placed piece exactly 53 px above at the same Left, touching
            ' with its b side. Codes 1 or 4 are accepted, and its number is later paired with
            ' chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The 53 px offset is the same one the third branch uses when it
                                ' snaps a piece below another.
                                If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        ' Same undo as in the other neighbour probes: move back
                                        ' and re-enable. The Exit Sub skips both the form and the
                                        ' counter.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next
        End If

        '------------------------------------------
        '  remettre le triangle à zéro
        '------------------------------------------

        For h = 1 To 61
            ' Overlap check over the even suffixes 2, 4 and 6: if another disabled even-numbered
            ' piece sits at exactly this position, the drop is undone. It runs after the neighbour
            ' probes, so their flags may already be 1, but the Exit Sub skips the calculation form
            ' and the counter.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test keeps triangle22_4 from rejecting itself. Once snapped
                            ' it is disabled and always matches its own position.
                            If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then
                                triangle22_4.Enabled = True
                                triangle22_4.Top = triangle22_1.Top
                                triangle22_4.Left = triangle22_1.Left
                                triangle22_4.Enabled = True
                                Exit Sub
                            End If

                        End If


                    End If
                Next

            Next

        Next

        ' Only a snap in the first branch opens a calculation form here. trd1 and trh1 then decide
        ' which of its three lines are filled and which are blanked.
        If trg1 = 1 Then
            ' Each successful drop creates and shows a new calculseul instance. The reference is
            ' local, so this handler keeps no hold on the form after it returns.
            Dim calc As New calculseul
            calc.Show()
            ' Timer2 is started and valide set to "1" only on the three paths that open a
            ' calculation form.
            Timer2.Enabled = True
            valide.Text = "1"

            '***************
            ' 1ere ligne g
            '***************

            If operation = 1 Then
                ' operation selects the line format, shown by the sign: 1 addition, 2 subtraction,
                ' 3 multiplication, 4 division. Line one pairs the touching neighbour's d number
                ' with this piece's g number.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first. With chiffre2d =
                ' 3 and chiffre1g = 2 the line reads 3 - 2. On a tie the else branch puts
                ' chiffre1g first, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2, each about half the time. Randomize
                ' reseeds from the system timer before each draw.
                Randomize()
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

                ' Division uses the same greater-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            '***************
            ' 2eme ligne g
            '***************

            If trd1 = 1 Then
                ' Line two is filled only when a neighbour was found on the right: its g number
                ' against this piece's d number, with the same ordering rule for each operation.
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

            '**************************************
            '3eme ligne g
            '**************************************

            If trh1 = 1 Then
                ' Line three pairs the upper neighbour's b number with this piece's h number.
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

            '******************************
            'ligne2 si trd1=0
            '******************************

            If trd1 = 0 Then
                ' With no right neighbour, line two is blanked with "/" and its result control is
                ' disabled.
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            '******************************
            'ligne3 si trh1=0
            '******************************

            If trh1 = 0 Then
                ' With no upper neighbour, line three is blanked the same way.
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            '****************************
            'total si trd1=0 et trh1=0
            '****************************

            If trd1 = 0 And trh1 = 0 Then
                ' When neither extra line is present only line one remains, so the total is
                ' blanked and disabled too. With at least one extra line, total is left untouched.
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            '************************
            ' chiffre multiple
            '************************

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled operand gets a prefix made of
                ' nombrechiffre and " x". m1 and m2 are always set; m3/m4 and m5/m6 are set only
                ' for lines that were filled.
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

        '************************************
        ' le triangle bougé est gauche
        '************************************

        If trg1 = 0 Then

            ' Second branch, reached only if the first did not snap: the slot now lies 30 px to
            ' the left of a placed piece (ctrl.Left - 30), where this piece's d side meets the
            ' neighbour's g side.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 tolerance, this time around (ctrl.Left - 30, ctrl.Top).
                                ' A neighbour at Left 100 gives a slot at 70, so a drop at Left 64
                                ' (offset -6) snaps and a drop at Left 58 (offset -12) does not.
                                If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 _
                                And triangle22_4.Left - (ctrl.Left - 30) <= 10 And triangle22_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's g side accepts codes 2 or 4. A wrong code
                                    ' returns the piece and ends the handler before the third
                                    ' branch is tried.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_4.Top = ctrl.Top
                                        triangle22_4.Left = ctrl.Left - 30
                                        triangle22_4.Enabled = False
                                        ' trg2 = 1 keeps the third branch from running and enables
                                        ' the neighbour probes and the form below.
                                        trg2 = 1
                                        ' gauche is set only here and is never cleared in this
                                        ' handler, so it stays 1 after any left-side snap.
                                        gauche = 1
                                    Else
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next

            '-------------------------------------------
            ' ch3d
            '-------------------------------------------

            If trg2 = 1 Then
                ' Look exactly 30 px to the left for a piece touching with its d side (code 3 or
                ' 4). Its number goes to chiffre3d for line two, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' Undo the snap: move back and re-enable, since the
                                            ' snap disabled the piece.
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            '------------------------------------------------------
            ' ch4b
            '------------------------------------------------------

            If trg2 = 1 Then
                ' Upper-neighbour test, identical to the first branch's but setting trh2.
                ' chiffre4b is the same field the first branch writes.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            '------------------------------------------
            '  remettre le triangle à zéro
            '------------------------------------------

            For h = 1 To 61
                ' Same overlap check as after the first branch. It runs only inside this branch,
                ' after the left-side probes.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then
                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' A form opens only after a left-side snap. Line one pairs the neighbour's g number
            ' with this piece's d number.
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                '***************
                ' 1ere ligne g
                '***************

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first ordering as in the first branch. For example, chiffre2g = 7
                    ' against chiffre1d = 5 gives 7 - 5.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random order as above: mul ends up 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If

                '***************
                ' 2eme ligne g
                '***************

                If trd2 = 1 Then
                    ' In this branch, line two uses the left neighbour's d number against this
                    ' piece's g number.
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If

                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If

                End If

                '**************************************
                '3eme ligne g
                '**************************************

                If trh2 = 1 Then
                    ' Line three pairs the upper neighbour's b number with chiffre1h, as in the
                    ' first branch.
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If

                End If

                '******************************
                'ligne2 si trd2=0
                '******************************

                If trd2 = 0 Then
                    ' Blank line two when no left neighbour matched.
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If

                '******************************
                'ligne3 si trh2=0
                '******************************

                If trh2 = 0 Then
                    ' Blank line three when no upper neighbour matched.
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If

                '****************************
                'total si trd2=0 et trh2=0
                '****************************

                If trd2 = 0 And trh2 = 0 Then
                    ' Only line one is left, so the total is blanked and disabled.
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                '************************
                ' chiffre multiple
                '************************

                If chiffremultiple = 1 Then
                    ' Same multiplier prefixes, applied only to the lines this branch filled.
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        '******************************************************
        ' si on a bouge un triangle du bas ou du milieu
        '******************************************************

        If trg1 = 0 And trg2 = 0 Then

            ' Third branch, run only when neither side snap happened: the slot lies directly below
            ' a placed piece, 53 px lower at the same Left, where the neighbour's b side meets
            ' this piece's h side.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Tolerance around (ctrl.Left, ctrl.Top + 53). A neighbour at Top
                                ' 200 gives a slot at 253, so a drop at Top 260 yields 260 - 200 -
                                ' 53 = 7 and snaps to 253. A drop at Top 265 yields 12 and does
                                ' not.
                                If triangle22_4.Top - ctrl.Top - 53 <= 10 And triangle22_4.Top - ctrl.Top - 53 >= -10 _
                                And triangle22_4.Left - ctrl.Left <= 10 And triangle22_4.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the neighbour's number for line one,
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle22_4.Top = ctrl.Top + 53
                                        triangle22_4.Left = ctrl.Left
                                        triangle22_4.Enabled = False
                                        ' trg3 = 1 enables the two side probes and the form in
                                        ' this branch.
                                        trg3 = 1
                                    Else
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next

                Next

            Next

            '-------------------------------------------
            ' ch3d
            '-------------------------------------------

            If trg3 = 1 Then
                ' Left neighbour of the snapped position, exactly 30 px away, touching with its d
                ' side. Its number goes to chiffre3d, and trd3 flags line two.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            '-------------------------------------------
            ' ch3g
            '-------------------------------------------

            If trg3 = 1 Then
                ' Right neighbour, exactly 30 px away, touching with its g side. Its number is
                ' stored in chiffre4g and flagged by trh3, so in this branch line three comes from
                ' a side neighbour rather than an upper one.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle22_4.Left + 30 = ctrl3.Left And triangle22_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            '------------------------------------------
            '  remettre le triangle à zéro
            '------------------------------------------

            For h = 1 To 61
                ' Overlap check again, run only inside this branch after its side probes.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then
                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' Form for a below snap. Line one pairs chiffre2b with chiffre1h, line two the left
            ' neighbour with chiffre1g and line three the right neighbour with chiffre1d.
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                '***************
                ' 1ere ligne g
                '***************

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2b = 4 and chiffre1h = 6, the test 4 > 6 is false, so the line
                    ' reads 6 - 4.
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If

                '***************
                ' 2eme ligne g
                '***************

                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If

                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If

                End If

                '*************************************
                '3eme ligne g
                '*************************************

                If trh3 = 1 Then
                    ' In this branch, line three takes the right neighbour's g number against
                    ' chiffre1d.
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Greater-first ordering again. For example, chiffre4g = 2 against
                        ' chiffre1d = 5 puts 5 first.
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If

                End If

                '******************************
                'ligne2 si trd3=0
                '******************************

                If trd3 = 0 Then
                    ' Blank line two when no left neighbour matched.
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If

                '******************************
                'ligne3 si trh3=0
                '******************************

                If trh3 = 0 Then
                    ' Blank line three when no right neighbour matched.
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                '****************************
                'total si trd3=0 et trh3=0
                '****************************

                If trd3 = 0 And trh3 = 0 Then
                    ' Only line one is left, so the total is blanked and disabled.
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                '************************
                ' chiffre multiple
                '************************

                If chiffremultiple = 1 Then
                    ' Same multiplier prefixes, applied only to the lines this branch filled.
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        '*****************************************
        'si toutes les variables sont à 0
        '*****************************************

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No branch snapped, either because the drop was outside every slot or below the
            ' socle1 limit. The piece returns to triangle22_1's coordinates, and Enabled is not
            ' changed here.
            Me.triangle22_4.Top = triangle22_1.Top
            Me.triangle22_4.Left = triangle22_1.Left

        End If

        '************************************
        ' si une variable est à 1 , compteur
        '************************************

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' At most one trg flag can be 1, because the second and third branches run only when
            ' the earlier flags are 0. Each accepted drop therefore adds exactly one to
            ' compteurtriangle. Drops undone by a mismatch or an overlap exit earlier and are not
            ' counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
#End Region

End Class
