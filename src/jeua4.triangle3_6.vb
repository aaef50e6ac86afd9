' Handles a mouse release on the piece triangle3_6 inside Panel1. A right-button release swaps it
' for triangle3_1; any other release runs up to three placement tests in turn, and each later test
' runs only if the earlier ones snapped nothing, so at most one of trg1, trg2 and trg3 ends at 1.
' Placed pieces are recognised only by Enabled = False. Colours and numbers are read from couleur
' and from chiffreg, chiffred or chiffreb right after couleur_triangle or chiffrage is called, so
' couleur1 or chiffre must be set before each call. A successful placement opens a calculseul
' window pairing neighbours' values with this piece's fixed values 7, 1 and 6, and adds one to the
' placement counter. A colour mismatch or an overlap sends the piece back to triangle3_1's
' position and ends the handler early.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over triangle3_6. The button 2 branch exits before any other field is
    ''' touched, so a right release leaves _mouseDown and all the flags below as they were.
    ''' </summary>
    Private Sub triangle3_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_6.MouseUpEvent

        ' A right-button release swaps this piece for triangle3_1. The checks below do not run on
        ' triangle3_6 afterwards.
        If e.button = 2 Then
            triangle3_6.Visible = False
            triangle3_1.Visible = True
            ' BringToFront raises triangle3_1 above overlapping controls in Panel1, so it is the
            ' one drawn and hit on top at the shared spot.
            triangle3_1.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any other non-right button still runs
        ' the placement tests below, with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are reset on each release because they are not declared in this method,
        ' and otherwise matches from a previous drop would leak into the tests and windows below.
        ' trg1 to trg3 say which placement test snapped the piece, and the trd and trh flags of
        ' the same number say which extra neighbours that test found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own operands. Each is paired with one neighbour value in the
        ' calculation window. For example, if the first test finds a neighbour whose chiffred is
        ' 3, row one shows 3 and 7.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 6

        '                                                                      EMPLACEMENTS BAS Apres COUVERTURE

        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each name is looked up by walking every control in Panel1, so the 183 names of
                ' one scan each cost a full pass over the list. A name that matches no control is
                ' skipped silently.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control counts as already placed. The drop counts only
                        ' while triangle3_6's top is above socle1.Top minus triangle1_1's height.
                        ' With socle1.Top 500 and a height of 53, any Top of 447 or more skips
                        ' this test.
                        If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' length 12 only caps how much is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 must already name
                            ' this control's slot. The call is made for every placed odd control
                            ' that passes the height check, even ones too far away to snap.
                            Call couleur_triangle()
                            ' The snap window is plus or minus 10 px around the slot 30 px right
                            ' of ctrl at the same top. For ctrl at Left 100, Top 200, a drop at
                            ' Left 135, Top 195 gives differences 5 and -5 and is accepted.
                            If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left + 30) <= 10 And triangle3_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 matches. Any other value inside the window
                                ' rejects the drop outright: the Exit Sub ends the whole scan,
                                ' even if a later control would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffred is read straight after chiffrage, so chiffre must
                                    ' name the same slot that couleur1 named.
                                    chiffre2d = chiffred
                                    triangle3_6.Top = ctrl.Top
                                    triangle3_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for every later scan
                                    ' that tests Enabled = False. The scan keeps going after this
                                    ' snap, so a later control that also lies in the window snaps
                                    ' the piece again and overwrites chiffre2d.
                                    triangle3_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to triangle3_1's spot. This branch does
                                    ' not touch Enabled, so the piece keeps its current value,
                                    ' including False if an earlier control in this same scan
                                    ' already snapped it.
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The neighbour checks run only after a snap, because they compare exact positions against
        ' the snapped Left and Top.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' This is an exact match with no tolerance: the neighbour must sit
                                ' exactly 30 px to the right at the same top, which is where a
                                ' piece snapped by the rule at the first test would sit.
                                If triangle3_6.Left + 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                    ' couleur 1 or 4 accepts the neighbour, and its "g" value
                                    ' becomes chiffre3g, paired with chiffre1d in row two. A
                                    ' mismatch undoes the snap: the piece returns to triangle3_1's
                                    ' spot and is re-enabled so it no longer counts as placed, and
                                    ' the counter is not incremented.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        triangle3_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If

        ' The same kind of check, for a placed piece exactly 53 px above at the same Left. Its "b"
        ' value goes to chiffre4b, paired with chiffre1h in row three, and it needs couleur 2 or
        ' 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        triangle3_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        '                                                                      EMPLACEMENTS HAUT

        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle3_6 is itself an even-indexed name and is disabled once
                            ' snapped, so its own name is excluded; without this it would always
                            ' collide with itself.
                            If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                ' Enabled is set True both before and after the move, so the piece
                                ' always ends enabled and is no longer treated as placed.
                                triangle3_6.Enabled = True
                                triangle3_6.Top = triangle3_1.Top
                                triangle3_6.Left = triangle3_1.Left
                                triangle3_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        '                                                                    CALCUL DES ADDITIONS et SOUSTRACTIONS

        If trg1 = 1 Then
            ' A new calculseul window is created and shown for every successful first-test
            ' placement, and nothing here closes earlier ones. Row one always uses the snapped
            ' neighbour. Rows two and three are filled only when trd1 or trh1 found another
            ' neighbour.
            Dim calculeul As New calculseul

            calculeul.Show()


            ' operation picks the sign for every row. A value outside 1 to 4 leaves the numbers
            ' and signs unset, although the "/" placeholders further down still apply.
            If operation = 1 Then '  ADDITION

                calculeul.chiffre1.Text = chiffre2d
                calculeul.chiffre2.Text = chiffre1g
                calculeul.signe1.Text = "+"

            ElseIf operation = 2 Then ' SOUSTRACTION
                ' The larger value goes first. With chiffre2d 3 and chiffre1g 7 the row reads 7 -
                ' 3. When the values are equal, the Else branch puts chiffre1g first, which shows
                ' the same numbers.
                If chiffre2d > chiffre1g Then
                    calculeul.chiffre1.Text = chiffre2d
                    calculeul.chiffre2.Text = chiffre1g
                Else
                    calculeul.chiffre1.Text = chiffre1g
                    calculeul.chiffre2.Text = chiffre2d
                End If

                calculeul.signe1.Text = "-"

            ElseIf operation = 3 Then ' MULTIPLICATION

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2 and picks the operand order at random. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculeul.chiffre1.Text = chiffre2d
                    calculeul.chiffre2.Text = chiffre1g
                Else
                    calculeul.chiffre1.Text = chiffre1g
                    calculeul.chiffre2.Text = chiffre2d
                End If

                calculeul.signe1.Text = "x"

            ElseIf operation = 4 Then ' DIVISION

                ' Division orders the operands the same way as subtraction. The values are only
                ' written into the window; nothing here computes a quotient.
                If chiffre2d > chiffre1g Then
                    calculeul.chiffre1.Text = chiffre2d
                    calculeul.chiffre2.Text = chiffre1g
                Else
                    calculeul.chiffre1.Text = chiffre1g
                    calculeul.chiffre2.Text = chiffre2d
                End If

                calculeul.signe1.Text = ":"
            End If


            ' Row two pairs the neighbour found 30 px to the right, through chiffre3g, with this
            ' piece's chiffre1d. It uses the same ordering and random rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculeul.chiffre3.Text = chiffre3g
                    calculeul.chiffre4.Text = chiffre1d
                    calculeul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculeul.chiffre3.Text = chiffre3g
                        calculeul.chiffre4.Text = chiffre1d
                    Else
                        calculeul.chiffre3.Text = chiffre1d
                        calculeul.chiffre4.Text = chiffre3g
                    End If

                    calculeul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeul.chiffre3.Text = chiffre3g
                        calculeul.chiffre4.Text = chiffre1d
                    Else
                        calculeul.chiffre3.Text = chiffre1d
                        calculeul.chiffre4.Text = chiffre3g
                    End If

                    calculeul.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculeul.chiffre3.Text = chiffre3g
                        calculeul.chiffre4.Text = chiffre1d
                    Else
                        calculeul.chiffre3.Text = chiffre1d
                        calculeul.chiffre4.Text = chiffre3g
                    End If

                    calculeul.signe2.Text = ":"

                End If

            End If
            ' Row three pairs the neighbour found 53 px above, through chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculeul.chiffre5.Text = chiffre4b
                    calculeul.chiffre6.Text = chiffre1h
                    calculeul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculeul.chiffre5.Text = chiffre4b
                        calculeul.chiffre6.Text = chiffre1h
                    Else
                        calculeul.chiffre5.Text = chiffre1h
                        calculeul.chiffre6.Text = chiffre4b
                    End If

                    calculeul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeul.chiffre5.Text = chiffre4b
                        calculeul.chiffre6.Text = chiffre1h
                    Else
                        calculeul.chiffre5.Text = chiffre1h
                        calculeul.chiffre6.Text = chiffre4b
                    End If


                    calculeul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculeul.chiffre5.Text = chiffre4b
                        calculeul.chiffre6.Text = chiffre1h
                    Else
                        calculeul.chiffre5.Text = chiffre1h
                        calculeul.chiffre6.Text = chiffre4b
                    End If


                    calculeul.signe3.Text = ":"
                End If

            End If

            ' A missing right-hand neighbour fills row two with "/" and disables resultat2.
            If trd1 = 0 Then
                calculeul.chiffre3.Text = "/"
                calculeul.chiffre4.Text = "/"
                calculeul.resultat2.Text = "/"
                calculeul.resultat2.Enabled = False
            End If

            ' Likewise a missing upper neighbour turns row three into "/" and disables resultat3.
            If trh1 = 0 Then
                calculeul.chiffre5.Text = "/"
                calculeul.chiffre6.Text = "/"
                calculeul.resultat3.Text = "/"
                calculeul.resultat3.Enabled = False
            End If

            ' When only row one is present, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculeul.total.Text = "/"
                calculeul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written to m1 and m2.
            ' It is also written to m3 to m6 for the rows in use; rows shown as "/" get nothing.
            If chiffremultiple = 1 Then
                calculeul.m1.Text = nombrechiffre & " x"
                calculeul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculeul.m3.Text = nombrechiffre & " x"
                    calculeul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculeul.m5.Text = nombrechiffre & " x"
                    calculeul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '                                                             test a GAUCHE


        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()
                                ' For ctrl at Left 100, Top 200, the target slot is Left 70. A
                                ' drop at Left 62, Top 208 gives differences -8 and 8 and is
                                ' accepted.
                                If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left - 30) <= 10 And triangle3_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_6.Top = ctrl.Top
                                        triangle3_6.Left = ctrl.Left - 30
                                        triangle3_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and nothing in this
                                        ' handler clears it.
                                        gauche = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' The neighbour checks for this test look the other way from the first test's: one
            ' piece further left, and one above.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' The neighbour must sit exactly 30 px left of the snapped
                                    ' piece at the same top. Its "d" side, with couleur 3 or 4,
                                    ' gives chiffre3d.
                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    ' A piece exactly 53 px above with couleur 2 or 4 gives
                                    ' chiffre4b, the same field the first test uses; only one
                                    ' test's value survives a given release.
                                    If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            '                                                                       EMPLACEMENT HAUT

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            '                                                                   CALCUL COTE GAUCHE

            If trg2 = 1 Then

                ' The window for the second test pairs chiffre2g with chiffre1d in row one,
                ' chiffre3d with chiffre1g in row two, and chiffre4b with chiffre1h in row three.
                ' Ordering and random rules are the same as in the first window.
                Dim calculeul As New calculseul

                calculeul.Show()


                If operation = 1 Then '  ADDITION

                    calculeul.chiffre1.Text = chiffre2g
                    calculeul.chiffre2.Text = chiffre1d
                    calculeul.signe1.Text = "+"

                ElseIf operation = 2 Then ' SOUSTRACTION
                    If chiffre2g > chiffre1d Then
                        calculeul.chiffre1.Text = chiffre2g
                        calculeul.chiffre2.Text = chiffre1d
                    Else
                        calculeul.chiffre1.Text = chiffre1d
                        calculeul.chiffre2.Text = chiffre2g
                    End If

                    calculeul.signe1.Text = "-"

                ElseIf operation = 3 Then ' MULTIPLICATION

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeul.chiffre1.Text = chiffre2g
                        calculeul.chiffre2.Text = chiffre1d
                    Else
                        calculeul.chiffre1.Text = chiffre1d
                        calculeul.chiffre2.Text = chiffre2g
                    End If

                    calculeul.signe1.Text = "x"

                ElseIf operation = 4 Then ' DIVISION

                    If chiffre2g > chiffre1d Then
                        calculeul.chiffre1.Text = chiffre2g
                        calculeul.chiffre2.Text = chiffre1d
                    Else
                        calculeul.chiffre1.Text = chiffre1d
                        calculeul.chiffre2.Text = chiffre2g
                    End If

                    calculeul.signe1.Text = ":"
                End If

                ' Row two appears only when the left-hand neighbour check set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculeul.chiffre3.Text = chiffre3d
                        calculeul.chiffre4.Text = chiffre1g
                        calculeul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = ":"

                    End If

                End If
                ' Row three appears only when the upper neighbour check set trh2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculeul.chiffre5.Text = chiffre4b
                        calculeul.chiffre6.Text = chiffre1h
                        calculeul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculeul.chiffre5.Text = chiffre4b
                            calculeul.chiffre6.Text = chiffre1h
                        Else
                            calculeul.chiffre5.Text = chiffre1h
                            calculeul.chiffre6.Text = chiffre4b
                        End If

                        calculeul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeul.chiffre5.Text = chiffre4b
                            calculeul.chiffre6.Text = chiffre1h
                        Else
                            calculeul.chiffre5.Text = chiffre1h
                            calculeul.chiffre6.Text = chiffre4b
                        End If


                        calculeul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculeul.chiffre5.Text = chiffre4b
                            calculeul.chiffre6.Text = chiffre1h
                        Else
                            calculeul.chiffre5.Text = chiffre1h
                            calculeul.chiffre6.Text = chiffre4b
                        End If


                        calculeul.signe3.Text = ":"
                    End If

                End If

                ' The "/" placeholders and disabled result boxes follow trd2 and trh2, exactly as
                ' in the first window.
                If trd2 = 0 Then
                    calculeul.chiffre3.Text = "/"
                    calculeul.chiffre4.Text = "/"
                    calculeul.resultat2.Text = "/"
                    calculeul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculeul.chiffre5.Text = "/"
                    calculeul.chiffre6.Text = "/"
                    calculeul.resultat3.Text = "/"
                    calculeul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculeul.total.Text = "/"
                    calculeul.total.Enabled = False
                End If

                ' The nombrechiffre text goes to m1 and m2, and to m3 to m6 only for the rows
                ' present in this window.
                If chiffremultiple = 1 Then
                    calculeul.m1.Text = nombrechiffre & " x"
                    calculeul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculeul.m3.Text = nombrechiffre & " x"
                        calculeul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculeul.m5.Text = nombrechiffre & " x"
                        calculeul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        '                                                                          ECHANGE DES BAS

        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For ctrl at Top 200, Left 100, a drop at Top 260, Left 95 gives
                                ' 260 - 200 - 53 = 7 and a horizontal difference of -5. Both are
                                ' within 10, so the piece snaps to Top 253, Left 100.
                                If triangle3_6.Top - ctrl.Top - 53 <= 10 And triangle3_6.Top - ctrl.Top - 53 >= -10 And triangle3_6.Left - ctrl.Left <= 10 And triangle3_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle3_6.Top = ctrl.Top + 53
                                        triangle3_6.Left = ctrl.Left
                                        triangle3_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' After this snap, neighbours are sought exactly 30 px to each side at the same top;
            ' there is no check above, since the snapped-to piece is already there.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' A piece exactly 30 px to the left, with couleur 3 or 4,
                                    ' gives chiffre3d, paired later with chiffre1g.
                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    ' A piece exactly 30 px to the right, with couleur 1 or 4,
                                    ' gives chiffre4g, paired later with chiffre1d and flagged
                                    ' through trh3.
                                    If triangle3_6.Left + 30 = ctrl3.Left And triangle3_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            '                                                                             EMPLACEMENTS HAUT

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            '                                                                        CALCUL TRIANGLE BAS D

            If trg3 = 1 Then

                ' Row one here pairs the piece above, through chiffre2b, with chiffre1h (6). Rows
                ' two and three use chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
                Dim calculeul As New calculseul

                calculeul.Show()


                If operation = 1 Then '  ADDITION

                    calculeul.chiffre1.Text = chiffre2b
                    calculeul.chiffre2.Text = chiffre1h
                    calculeul.signe1.Text = "+"

                ElseIf operation = 2 Then ' SOUSTRACTION
                    ' The same ordering as the other subtractions: with chiffre2b 9 and chiffre1h
                    ' 6 the row reads 9 - 6.
                    If chiffre2b > chiffre1h Then
                        calculeul.chiffre1.Text = chiffre2b
                        calculeul.chiffre2.Text = chiffre1h
                    Else
                        calculeul.chiffre1.Text = chiffre1h
                        calculeul.chiffre2.Text = chiffre2b
                    End If

                    calculeul.signe1.Text = "-"

                ElseIf operation = 3 Then ' MULTIPLICATION

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculeul.chiffre1.Text = chiffre2b
                        calculeul.chiffre2.Text = chiffre1h
                    Else
                        calculeul.chiffre1.Text = chiffre1h
                        calculeul.chiffre2.Text = chiffre2b
                    End If

                    calculeul.signe1.Text = "x"

                ElseIf operation = 4 Then ' DIVISION

                    If chiffre2b > chiffre1h Then
                        calculeul.chiffre1.Text = chiffre2b
                        calculeul.chiffre2.Text = chiffre1h
                    Else
                        calculeul.chiffre1.Text = chiffre1h
                        calculeul.chiffre2.Text = chiffre2b
                    End If

                    calculeul.signe1.Text = ":"
                End If


                ' Row two is filled only when trd3 found the left-hand neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculeul.chiffre3.Text = chiffre3d
                        calculeul.chiffre4.Text = chiffre1g
                        calculeul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculeul.chiffre3.Text = chiffre3d
                            calculeul.chiffre4.Text = chiffre1g
                        Else
                            calculeul.chiffre3.Text = chiffre1g
                            calculeul.chiffre4.Text = chiffre3d
                        End If

                        calculeul.signe2.Text = ":"

                    End If

                End If
                ' Row three is filled only when trh3 found the right-hand neighbour, so its
                ' operands are chiffre4g and chiffre1d rather than the upper-neighbour pair used
                ' by the other windows.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculeul.chiffre5.Text = chiffre4g
                        calculeul.chiffre6.Text = chiffre1d
                        calculeul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculeul.chiffre5.Text = chiffre4g
                            calculeul.chiffre6.Text = chiffre1d
                        Else
                            calculeul.chiffre5.Text = chiffre1d
                            calculeul.chiffre6.Text = chiffre4g
                        End If

                        calculeul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculeul.chiffre5.Text = chiffre4g
                            calculeul.chiffre6.Text = chiffre1d
                        Else
                            calculeul.chiffre5.Text = chiffre1d
                            calculeul.chiffre6.Text = chiffre4g
                        End If


                        calculeul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculeul.chiffre5.Text = chiffre4g
                            calculeul.chiffre6.Text = chiffre1d
                        Else
                            calculeul.chiffre5.Text = chiffre1d
                            calculeul.chiffre6.Text = chiffre4g
                        End If


                        calculeul.signe3.Text = ":"
                    End If

                End If

                ' The placeholders follow trd3 and trh3, leaving "/" and disabled boxes for rows
                ' without a neighbour.
                If trd3 = 0 Then
                    calculeul.chiffre3.Text = "/"
                    calculeul.chiffre4.Text = "/"
                    calculeul.resultat2.Text = "/"
                    calculeul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculeul.chiffre5.Text = "/"
                    calculeul.chiffre6.Text = "/"
                    calculeul.resultat3.Text = "/"
                    calculeul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculeul.total.Text = "/"
                    calculeul.total.Enabled = False
                End If

                ' The nombrechiffre text again goes only to the rows present.
                If chiffremultiple = 1 Then
                    calculeul.m1.Text = nombrechiffre & " x"
                    calculeul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculeul.m3.Text = nombrechiffre & " x"
                        calculeul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculeul.m5.Text = nombrechiffre & " x"
                        calculeul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' No test snapped, so the piece returns to triangle3_1's position. Nothing in this call
        ' disabled it, so it stays in whatever Enabled state it had.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_6.Top = triangle3_1.Top
            triangle3_6.Left = triangle3_1.Left
        End If

        ' This point is reached only when no check above exited early, so the counter grows by
        ' exactly one per accepted placement. The new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
