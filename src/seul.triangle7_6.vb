' Drops the movable piece triangle7_6 onto the pieces already placed in Panel1 when the mouse
' button is released, and fills a new calculseul form with operand pairs and an operator sign.
' Three placements are tried in a fixed order: to the right of a placed piece, then to its left,
' then below it. A later placement is tried only when the earlier ones did not snap. Each
' placement checks edge keys through couleur_triangle and chiffrage, reading back couleur,
' chiffred, chiffreg and chiffreb. It then looks for further touching neighbours and rejects
' overlaps. A rejected or unmatched drop sends the piece back to triangle7_1's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Button 2 only swaps pieces and returns. Button 1 clears _mouseDown and continues. Any other
    ''' button value clears nothing but still runs the whole placement logic below.
    ''' </summary>
    Private Sub triangle7_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_6.MouseUpEvent
        ' Each form variable belongs to one placement. At most one form is created per drop,
        ' because the second placement runs only when trg1 is 0 and the third only when trg1 and
        ' trg2 are both 0.
        Dim calcul, calcul2, calcul3 As calculseul
        If e.button = 2 Then
            ' Hides this piece and shows triangle7_1 in front of the other controls. Every flag
            ' and position below is left untouched.
            Me.triangle7_6.Visible = False
            Me.triangle7_1.Visible = True
            Me.triangle7_1.BringToFront()
            Return
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between drops;
        ' zeroing them stops a previous drop's matches from leaking into this one. trg1, trg2 and
        ' trg3 mark which placement snapped. The trd and trh flags with the same digit mark
        ' whether that placement's second and third operand rows found a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own edges. chiffre1g is always paired with a value
        ' read through a "d" key, chiffre1d with one read through a "g" key, and chiffre1h with
        ' one read through a "b" key. Changing one therefore changes every row that uses that
        ' edge.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 5
        ' First placement. It walks the names triangle1_1 to triangle61_5 with an odd second
        ' index, comparing each name against every control in Panel1. It looks for a placed piece
        ' that this piece can sit beside, at that piece's Left + 30 and the same Top.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The drop must also be high
                        ' enough: this piece's Top must be strictly less than socle1.Top minus
                        ' triangle1_1.Height. For example, with socle1.Top 500 and a height of 53,
                        ' Top 446 passes and Top 447 does not.
                        If ctrl.Enabled = False And Me.triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d"; the length 12 only caps
                            ' the rest. couleur1 must be set before couleur_triangle is called,
                            ' because couleur is read straight after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets from the target spot (ctrl.Left + 30, ctrl.Top) must
                            ' lie within ±10 px inclusive. Example: ctrl at Left 100, Top 200 and
                            ' this piece at Left 137, Top 195 gives offsets 7 and -5, so it snaps
                            ' to Left 130, Top 200. At Left 141 the offset is 11 and this ctrl is
                            ' ignored.
                            If Me.triangle7_6.Top - ctrl.Top <= 10 And Me.triangle7_6.Top - ctrl.Top >= -10 And Me.triangle7_6.Left - (ctrl.Left + 30) <= 10 And Me.triangle7_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts contact on this side. Any other
                                ' value ends the whole drop at once, with the piece moved back to
                                ' triangle7_1's position and no form opened.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same key through chiffre, and its value
                                    ' is taken from chiffred. That value becomes the neighbour's
                                    ' operand in the first row, paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact target because the neighbour
                                    ' scans below compare positions with =. Disabling it marks it
                                    ' as placed, which is the same Enabled = False test this
                                    ' handler uses to recognise other placed pieces.
                                    Me.triangle7_6.Top = ctrl.Top
                                    Me.triangle7_6.Left = (ctrl.Left) + 30
                                    Me.triangle7_6.Enabled = False
                                    ' The loops keep running after a snap, so a later name that
                                    ' also falls within the window can move the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1

                                Else
                                    ' This rejection returns before any form opens and before
                                    ' compteurtriangle is counted.
                                    Me.triangle7_6.Top = Me.triangle7_1.Top
                                    Me.triangle7_6.Left = Me.triangle7_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' déplacement des nombres senés________________________________________________________________

        If trg1 = 1 Then
            ' With the piece snapped, this scan looks for a placed piece exactly 30 px to its
            ' right at the same Top. That piece's "g" key supplies the second operand row, paired
            ' with chiffre1d.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here, not the ±10 window. A neighbour
                                ' even 1 px off is not counted and the second row stays empty.
                                If ((Me.triangle7_6.Left) + 30 = ctrl2.Left) _
                                        And (Me.triangle7_6.Top = ctrl2.Top) Then
                                    ' A touching neighbour whose couleur is neither 1 nor 4
                                    ' cancels the whole drop, even though the first contact was
                                    ' accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled by the snap, so it is re-enabled
                                        ' as well as moved back to triangle7_1's position.
                                        Me.triangle7_6.Top = Me.triangle7_1.Top
                                        Me.triangle7_6.Left = Me.triangle7_1.Left
                                        Me.triangle7_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '__________________________________________________________________________________
        ' déplacement des nombres sénés_______________________________________________________________

        If trg1 = 1 Then
            ' Looks for a placed piece whose Top is exactly 53 px smaller, at the same Left. Its
            ' "b" key must give couleur 3 or 4, and its number from chiffreb becomes the third
            ' row, paired with chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (Me.triangle7_6.Top - 53 = ctrl3.Top) _
                                       And (Me.triangle7_6.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        ' Same cancellation as for the second row: the piece goes
                                        ' back and is re-enabled, and nothing is counted.
                                        Me.triangle7_6.Top = Me.triangle7_1.Top
                                        Me.triangle7_6.Left = Me.triangle7_1.Left
                                        Me.triangle7_6.Enabled = True

                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '___________________________________________________________________________________________

        For h = 1 To 61
            ' Overlap check over names with an even second index (triangle1_2 to triangle61_6). A
            ' placed piece at exactly this piece's Top and Left cancels the drop. The name test
            ' skips triangle7_6 itself, which is in this set and may have just been disabled. This
            ' check runs even when trg1 is 0, and then it tests the unsnapped drop position.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If Me.triangle7_6.Top = ctrl4.Top And Me.triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                ' Enabled is restored because the snap above may have disabled the
                                ' piece; the piece then returns to triangle7_1's position.
                                Me.triangle7_6.Enabled = True
                                Me.triangle7_6.Top = Me.triangle7_1.Top
                                Me.triangle7_6.Left = Me.triangle7_1.Left
                                Me.triangle7_6.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '____________________________________________________________________________

        If trg1 = 1 Then

            ' A snapped first placement opens a new calculseul form, enables Timer2 and writes "1"
            ' into valide, even when neither extra row found a neighbour.
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            '_____________________________________________________________________

            ' chaine 1

            If operation = 1 Then
                ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value
                ' leaves chiffre1, chiffre2 and signe1 as the new form created them. For + the
                ' neighbour's number always comes first.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = ("+")
            ElseIf operation = 2 Then
                ' For - the larger number goes first. With chiffre1g fixed at 3, a chiffre2d of 8
                ' gives "8 - 3" and a chiffre2d of 2 gives "3 - 2". Equal values take the Else
                ' branch, which produces the same text either way.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ("-")
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. A result of 1 keeps the neighbour's number first and 2
                ' swaps the pair, so the factor order varies between drops.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ("x")

            ElseIf operation = 4 Then
                ' Division also puts the larger number first, using the same comparison and tie
                ' rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = (":")
            End If

            ' The second row is written only when a right-hand neighbour was accepted. Otherwise
            ' it receives "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' For + the neighbour's chiffre3g comes first and this piece's chiffre1d
                    ' second.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = (":")
                End If
            End If

            ' The third row is written only when a piece directly above was accepted.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = (":")
                End If
            End If

            ' A missing row shows "/" in both operands and in its result box, and that result box
            ' is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = ("/")
                calcul.chiffre4.Text = ("/")
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = ("/")
                calcul.chiffre6.Text = ("/")
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. If one extra row
            ' exists, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a multiplier label made of
            ' nombrechiffre followed by " x"; for example, 10 gives "10 x". The m labels of
            ' missing rows are left untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
            '______________________________________________________________________________

        End If

        '_____________________________________________________________________________

        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap. It uses the same odd-name
            ' scan and height limit, but aims for the spot 30 px to the left of a placed piece. It
            ' reads that piece's "g" key and requires couleur 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 px around (ctrl.Left - 30, ctrl.Top). For
                                ' example, ctrl at Left 100, Top 200 and this piece at Left 65,
                                ' Top 204 gives offsets -5 and 4, so it snaps to Left 70, Top 200.
                                If Me.triangle7_6.Top - ctrl.Top <= 10 And Me.triangle7_6.Top - ctrl.Top >= -10 And Me.triangle7_6.Left - (ctrl.Left - 30) <= 10 And Me.triangle7_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg holds the neighbour's number after chiffrage.
                                        ' It becomes the first operand, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        Me.triangle7_6.Top = ctrl.Top
                                        Me.triangle7_6.Left = (ctrl.Left) - 30
                                        Me.triangle7_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        Me.triangle7_6.Top = Me.triangle7_1.Top
                                        Me.triangle7_6.Left = Me.triangle7_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' déplacement des nombres senés________________________________________________________________

            If trg2 = 1 Then
                ' The second-row neighbour here sits exactly 30 px to the left at the same Top.
                ' Its "d" key must give couleur 2 or 4, and its number is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((Me.triangle7_6.Left) - 30 = ctrl2.Left) _
                                            And (Me.triangle7_6.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            Me.triangle7_6.Top = Me.triangle7_1.Top
                                            Me.triangle7_6.Left = Me.triangle7_1.Left
                                            Me.triangle7_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '__________________________________________________________________________________
            ' déplacement des nombres sénés_______________________________________________________________

            If trg2 = 1 Then
                ' The third row again uses a piece exactly 53 px above at the same Left. Its "b"
                ' number is paired with chiffre1h and stored in the same chiffre4b used by the
                ' first placement.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (Me.triangle7_6.Top - 53 = ctrl3.Top) _
                                           And (Me.triangle7_6.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            Me.triangle7_6.Top = Me.triangle7_1.Top
                                            Me.triangle7_6.Left = Me.triangle7_1.Left
                                            Me.triangle7_6.Enabled = True

                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '___________________________________________________________________________________________

            For h = 1 To 61
                ' Same overlap check as before. It runs whether or not the second placement
                ' snapped, so an unmatched drop onto an occupied spot also returns here.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle7_6.Top = ctrl4.Top And Me.triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    Me.triangle7_6.Enabled = True
                                    Me.triangle7_6.Top = Me.triangle7_1.Top
                                    Me.triangle7_6.Left = Me.triangle7_1.Left
                                    Me.triangle7_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '____________________________________________________________________________

            If trg2 = 1 Then

                ' Opens the form for the second placement under the same conditions as the first:
                ' it also enables Timer2 and writes "1" into valide.
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                '_____________________________________________________________________

                ' chaine 1

                If operation = 1 Then
                    ' Row one pairs the neighbour's chiffre2g with this piece's chiffre1d.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 2, a chiffre2g of 8 gives "8 - 2" and a chiffre2g of
                    ' 1 gives "2 - 1".
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same draw of 1 or 2 as in the first placement, deciding which factor is
                    ' shown first.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ("x")

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = (":")
                End If

                ' Row two pairs chiffre3d, from the piece on the left, with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = (":")
                    End If
                End If

                ' Row three is built exactly as in the first placement, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = (":")
                    End If
                End If

                ' Missing rows and the total are blanked with "/" and disabled by the same rules
                ' as in the first placement.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = ("/")
                    calcul2.chiffre4.Text = ("/")
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = ("/")
                    calcul2.chiffre6.Text = ("/")
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the first placement, using trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
                '______________________________________________________________________________

            End If


        End If

        '____________________________________________________

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped. The piece aims for
            ' the spot 53 px below a placed piece at the same Left. It reads that piece's "b" key
            ' and requires couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical offset subtracts 53 before the ±10 test. For
                                ' example, ctrl at Top 200, Left 100 and this piece at Top 260,
                                ' Left 95 gives 260 - 200 - 53 = 7 and -5, so it snaps to Top 253,
                                ' Left 100.
                                If Me.triangle7_6.Top - ctrl.Top - 53 <= 10 And Me.triangle7_6.Top - ctrl.Top - 53 >= -10 And Me.triangle7_6.Left - ctrl.Left <= 10 And Me.triangle7_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb gives the first operand, which is paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb
                                        Me.triangle7_6.Top = ctrl.Top + 53
                                        Me.triangle7_6.Left = (ctrl.Left)
                                        Me.triangle7_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        Me.triangle7_6.Top = Me.triangle7_1.Top
                                        Me.triangle7_6.Left = Me.triangle7_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' déplacement des nombres senés________________________________________________________________

            If trg3 = 1 Then
                ' After snapping below, the second row looks for a placed piece exactly 30 px to
                ' the left at the same Top. Its "d" key must give couleur 2 or 4, and its number
                ' is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((Me.triangle7_6.Left) - 30 = ctrl2.Left) _
                                            And (Me.triangle7_6.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            Me.triangle7_6.Top = Me.triangle7_1.Top
                                            Me.triangle7_6.Left = Me.triangle7_1.Left
                                            Me.triangle7_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '__________________________________________________________________________________
            ' déplacement des nombres sénés_______________________________________________________________

            If trg3 = 1 Then
                ' The third row here is a neighbour exactly 30 px to the right, with a "g" key and
                ' couleur 1 or 4, paired with chiffre1d. The other two placements instead use a
                ' piece above for their third row.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (Me.triangle7_6.Left + 30 = ctrl3.Left) _
                                           And (Me.triangle7_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            Me.triangle7_6.Top = Me.triangle7_1.Top
                                            Me.triangle7_6.Left = Me.triangle7_1.Left
                                            Me.triangle7_6.Enabled = True

                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '___________________________________________________________________________________________

            For h = 1 To 61
                ' The overlap check runs again, so a piece can be rejected here even after the
                ' third placement snapped.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle7_6.Top = ctrl4.Top And Me.triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    Me.triangle7_6.Enabled = True
                                    Me.triangle7_6.Top = Me.triangle7_1.Top
                                    Me.triangle7_6.Left = Me.triangle7_1.Left
                                    Me.triangle7_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '____________________________________________________________________________

            If trg3 = 1 Then

                ' Opens the form for the third placement, with the same Timer2 and valide side
                ' effects.
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                '_____________________________________________________________________

                ' chaine 1

                If operation = 1 Then
                    ' Row one pairs chiffre2b, from the piece above, with chiffre1h.
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then

                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ("x")

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = (":")
                End If

                ' Row two pairs chiffre3d, from the piece on the left, with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = (":")
                    End If
                End If

                ' Row three pairs chiffre4g, from the piece on the right, with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = (":")
                    End If
                End If

                ' Missing rows and the total are blanked and disabled by the same rules as in the
                ' other two placements.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = ("/")
                    calcul3.chiffre4.Text = ("/")
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = ("/")
                    calcul3.chiffre6.Text = ("/")
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier labels use trd3 and trh3 to skip missing rows.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '_____________________________________________________
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No placement snapped, either because no placed piece was within range or because the
            ' piece was dropped too low. The piece returns to triangle7_1's position with Enabled
            ' unchanged, since no snap disabled it.
            Me.triangle7_6.Top = Me.triangle7_1.Top
            Me.triangle7_6.Left = Me.triangle7_1.Left

        End If

        ' Only a drop that snapped and passed every colour and overlap check reaches this point
        ' with a flag set, because rejections return earlier. compteurtriangle counts those drops
        ' and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
