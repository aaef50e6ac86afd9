' Handles the release of the draggable piece triangle56_5 on Panel1. A right release swaps it for
' triangle56_6; any other release tries to snap it next to a placed piece. Up to three attempts
' run in turn, each only when the earlier ones did not snap: to the right of a piece, to the left
' of one, then above one. After a snap it checks the other sides for touching pieces and refuses
' the drop if a piece already occupies the exact spot. Otherwise it opens a calculseul form with
' one arithmetic pair per touching side. Colour and number lookups pass through shared fields
' around couleur_triangle and chiffrage.
Partial Public Class jeua3
    Inherits Form


    ''' <summary>
    ''' Every refusal path sends the piece back to triangle56_2's position and leaves with Exit Sub.
    ''' That skips the form and the counter at the end, so compteurtriangle only grows when a scan
    ''' snapped and no later check refused the drop.
    ''' </summary>
    Private Sub triangle56_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_5.MouseUpEvent
        ' Button value 2 is the right button here. The piece is hidden and triangle56_6 is shown
        ' in front in its place, and no placement logic runs for that release.
        If e.button = 2 Then
            triangle56_5.Visible = False
            triangle56_6.Visible = True
            triangle56_6.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Left release clears _mouseDown; the placement scan below runs for any button but the
            ' right one.
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on each release. trgN records which attempt snapped, and
        ' trdN and trhN record which extra sides of that attempt found a matching neighbour; the
        ' form-building blocks read them to choose which rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this piece's own g, d and b sides. Each is paired in the
        ' form with the number of the side it touches; for example, chiffre1g = 4 is paired with
        ' the left anchor's d number.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 3
        ' First attempt: find a placed piece that this one can sit 30 px to the right of. Only
        ' names with an even second number (_2, _4, _6) are built, so triangle56_5 and other
        ' odd-suffix controls never act as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each built name is found by walking the whole of Panel1.Controls, so the 61 × 3
                ' = 183 names cost 183 full passes over the panel for this scan alone.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' Only disabled controls count as placed pieces, and an anchor must sit
                        ' higher than socle1.Top minus one triangle1_1 height; pieces at or below
                        ' that line are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur_triangle then
                            ' runs with it, and couleur is read only if the position test below
                            ' passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' This is a snap window of ±10 px on both axes around the spot 30 px
                            ' right of the anchor. With the anchor at Left 100, Top 200, a drop at
                            ' Left 137, Top 195 gives differences 7 and -5 and is accepted.
                            If triangle56_5.Top - ctrl.Top <= 10 And triangle56_5.Top - ctrl.Top >= -10 And triangle56_5.Left - (ctrl.Left + 30) <= 10 And triangle56_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 lets the piece join the anchor's d side; any
                                ' other value sends the piece back and ends the handler at once.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage runs with chiffre set to the same side key, and
                                    ' its output is taken from chiffred straight after, to be
                                    ' paired with chiffre1g in row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset and disabled. The
                                    ' neighbour scans that follow compare with = rather than a
                                    ' window, so they depend on this exact placement.
                                    triangle56_5.Top = ctrl.Top
                                    triangle56_5.Left = (ctrl.Left + 30)
                                    triangle56_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour refusal puts the piece back and exits, so no form
                                    ' opens and the counter is not raised.
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    Exit Sub
                                End If

                            End If


                        End If


                    End If

                Next
            Next
        Next

        ' This looks for a second placed piece exactly 30 px further right at the same Top; that
        ' neighbour's g side must suit this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is required: a neighbour 1 px off the Left + 30
                                ' offset does not count as touching.
                                If (triangle56_5.Left + 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's g number is kept for row 2, where
                                        ' it is paired with chiffre1d (2).
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Refusing here also re-enables the piece, undoing the
                                        ' disable from the snap, before leaving without a form.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If
                    Next
                Next
            Next

        End If


        ' This looks for a placed piece directly below, whose h side is tested.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The lower neighbour must be exactly 53 px down at the same Left;
                                ' 53 is the vertical step and 30 the horizontal step used
                                ' throughout this handler.
                                If (triangle56_5.Top + 53) = ctrl3.Top And triangle56_5.Left = ctrl3.Left Then
                                    ' Any couleur from 1 to 4 is accepted on the h side, and other
                                    ' values refuse the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is filled by all three attempts and always
                                        ' paired with chiffre1b (3).
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' This is the collision check against odd-suffix pieces. If a disabled one sits at exactly
        ' the current Top and Left, the spot is taken and the piece is re-enabled and sent back.
        ' It runs even when nothing snapped, in which case it compares the raw drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from colliding with itself, since
                            ' triangle56_5 carries an odd suffix and is among the names built by
                            ' this scan.
                            If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                triangle56_5.Enabled = True
                                triangle56_5.Top = triangle56_2.Top
                                triangle56_5.Left = triangle56_2.Left
                                triangle56_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A new calculseul form opens for the first attempt. Row 1 always gets the anchor pair,
        ' and rows 2 and 3 are filled only when trd1 or trh1 found a neighbour.
        If trg1 = 1 Then
            ' Show is called before the labels are set, so the form becomes visible and is then
            ' filled in.
            Dim calculseul8 As New calculseul
            calculseul8.Show()
            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. For - the larger
            ' value goes first, so chiffre2d = 7 against chiffre1g = 4 shows 7 - 4, while
            ' chiffre2d = 2 shows 4 - 2.
            If operation = 1 Then
                calculseul8.chiffre1.Text = chiffre2d
                calculseul8.chiffre2.Text = chiffre1g
                calculseul8.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul8.chiffre1.Text = chiffre2d
                    calculseul8.chiffre2.Text = chiffre1g
                Else
                    calculseul8.chiffre1.Text = chiffre1g
                    calculseul8.chiffre2.Text = chiffre2d
                End If

                calculseul8.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2; it only decides
                ' which factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul8.chiffre1.Text = chiffre2d
                    calculseul8.chiffre2.Text = chiffre1g
                Else
                    calculseul8.chiffre1.Text = chiffre1g
                    calculseul8.chiffre2.Text = chiffre2d
                End If
                calculseul8.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first: 2 against 4 shows 4 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul8.chiffre1.Text = chiffre2d
                    calculseul8.chiffre2.Text = chiffre1g
                Else
                    calculseul8.chiffre1.Text = chiffre1g
                    calculseul8.chiffre2.Text = chiffre2d
                End If
                calculseul8.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g number with chiffre1d, using the same ordering
            ' and sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul8.chiffre3.Text = chiffre3g
                    calculseul8.chiffre4.Text = chiffre1d
                    calculseul8.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul8.chiffre3.Text = chiffre3g
                        calculseul8.chiffre4.Text = chiffre1d
                    Else
                        calculseul8.chiffre3.Text = chiffre1d
                        calculseul8.chiffre4.Text = chiffre3g
                    End If
                    calculseul8.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul8.chiffre3.Text = chiffre3g
                        calculseul8.chiffre4.Text = chiffre1d
                    Else
                        calculseul8.chiffre3.Text = chiffre1d
                        calculseul8.chiffre4.Text = chiffre3g
                    End If
                    calculseul8.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul8.chiffre3.Text = chiffre3g
                        calculseul8.chiffre4.Text = chiffre1d
                    Else
                        calculseul8.chiffre3.Text = chiffre1d
                        calculseul8.chiffre4.Text = chiffre3g
                    End If
                    calculseul8.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number (chiffre4h) with chiffre1b, under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul8.chiffre5.Text = chiffre4h
                    calculseul8.chiffre6.Text = chiffre1b
                    calculseul8.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul8.chiffre5.Text = chiffre4h
                        calculseul8.chiffre6.Text = chiffre1b
                    Else
                        calculseul8.chiffre5.Text = chiffre1b
                        calculseul8.chiffre6.Text = chiffre4h
                    End If
                    calculseul8.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul8.chiffre5.Text = chiffre4h
                        calculseul8.chiffre6.Text = chiffre1b
                    Else
                        calculseul8.chiffre5.Text = chiffre1b
                        calculseul8.chiffre6.Text = chiffre4h
                    End If
                    calculseul8.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul8.chiffre5.Text = chiffre4h
                        calculseul8.chiffre6.Text = chiffre1b
                    Else
                        calculseul8.chiffre5.Text = chiffre1b
                        calculseul8.chiffre6.Text = chiffre4h
                    End If
                    calculseul8.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / in both operands and its result box, and that box is
            ' disabled.
            If trd1 = 0 Then
                calculseul8.chiffre3.Text = "/"
                calculseul8.chiffre4.Text = "/"
                calculseul8.resultat2.Text = "/"
                calculseul8.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul8.chiffre5.Text = "/"
                calculseul8.chiffre6.Text = "/"
                calculseul8.resultat3.Text = "/"
                calculseul8.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is also set to / and disabled, leaving
            ' only row 1 active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul8.total.Text = "/"
                calculseul8.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' Labels of rows left at / are not changed.
            If chiffremultiple = 1 Then
                calculseul8.m1.Text = nombrechiffre & " x"
                calculseul8.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul8.m3.Text = nombrechiffre & " x"
                    calculseul8.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul8.m5.Text = nombrechiffre & " x"
                    calculseul8.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        ' Second attempt, reached only when no anchor fell inside the first window: the piece is
        ' now tried 30 px left of an anchor whose g side is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The same ±10 px window applies, centred 30 px left of the
                                ' anchor. An anchor at Left 100 gives target Left 70, so a drop at
                                ' Left 64 (difference -6) is accepted.
                                If triangle56_5.Top - ctrl.Top <= 10 And triangle56_5.Top - ctrl.Top >= -10 And triangle56_5.Left - (ctrl.Left - 30) <= 10 And triangle56_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g side accepts couleur 2 or 4 only.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_5.Top = ctrl.Top
                                        triangle56_5.Left = (ctrl.Left - 30)
                                        triangle56_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt.
                                        gauche = 1

                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If


                        End If

                    Next
                Next
            Next

            ' The second neighbour lies exactly 30 px to the left of the snapped piece at the same
            ' Top. Its d side must give couleur 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle56_5.Left - 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same lower-neighbour test as in the first attempt, here filling
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle56_5.Top + 53) = ctrl3.Top And triangle56_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-position collision check with odd-suffix pieces as in the
            ' first attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' calculseul9 mirrors the first form with the sides swapped. Row 1 pairs the anchor's
            ' g number with chiffre1d, row 2 pairs the left neighbour's d number with chiffre1g,
            ' and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul9 As New calculseul
                calculseul9.Show()
                If operation = 1 Then
                    calculseul9.chiffre1.Text = chiffre2g
                    calculseul9.chiffre2.Text = chiffre1d
                    calculseul9.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul9.chiffre1.Text = chiffre2g
                        calculseul9.chiffre2.Text = chiffre1d
                    Else
                        calculseul9.chiffre1.Text = chiffre1d
                        calculseul9.chiffre2.Text = chiffre2g
                    End If
                    calculseul9.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul9.chiffre1.Text = chiffre2g
                        calculseul9.chiffre2.Text = chiffre1d
                    Else
                        calculseul9.chiffre1.Text = chiffre1d
                        calculseul9.chiffre2.Text = chiffre2g
                    End If
                    calculseul9.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul9.chiffre1.Text = chiffre2g
                        calculseul9.chiffre2.Text = chiffre1d
                    Else
                        calculseul9.chiffre1.Text = chiffre1d
                        calculseul9.chiffre2.Text = chiffre2g
                    End If
                    calculseul9.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul9.chiffre3.Text = chiffre3d
                        calculseul9.chiffre4.Text = chiffre1g
                        calculseul9.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul9.chiffre3.Text = chiffre3d
                            calculseul9.chiffre4.Text = chiffre1g
                        Else
                            calculseul9.chiffre3.Text = chiffre1g
                            calculseul9.chiffre4.Text = chiffre3d
                        End If
                        calculseul9.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul9.chiffre3.Text = chiffre3d
                            calculseul9.chiffre4.Text = chiffre1g
                        Else
                            calculseul9.chiffre3.Text = chiffre1g
                            calculseul9.chiffre4.Text = chiffre3d
                        End If
                        calculseul9.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul9.chiffre3.Text = chiffre3d
                            calculseul9.chiffre4.Text = chiffre1g
                        Else
                            calculseul9.chiffre3.Text = chiffre1g
                            calculseul9.chiffre4.Text = chiffre3d
                        End If
                        calculseul9.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul9.chiffre5.Text = chiffre4h
                        calculseul9.chiffre6.Text = chiffre1b
                        calculseul9.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul9.chiffre5.Text = chiffre4h
                            calculseul9.chiffre6.Text = chiffre1b
                        Else
                            calculseul9.chiffre5.Text = chiffre1b
                            calculseul9.chiffre6.Text = chiffre4h
                        End If
                        calculseul9.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul9.chiffre5.Text = chiffre4h
                            calculseul9.chiffre6.Text = chiffre1b
                        Else
                            calculseul9.chiffre5.Text = chiffre1b
                            calculseul9.chiffre6.Text = chiffre4h
                        End If
                        calculseul9.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul9.chiffre5.Text = chiffre4h
                            calculseul9.chiffre6.Text = chiffre1b
                        Else
                            calculseul9.chiffre5.Text = chiffre1b
                            calculseul9.chiffre6.Text = chiffre4h
                        End If
                        calculseul9.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul9.chiffre3.Text = "/"
                    calculseul9.chiffre4.Text = "/"
                    calculseul9.resultat2.Text = "/"
                    calculseul9.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul9.chiffre5.Text = "/"
                    calculseul9.chiffre6.Text = "/"
                    calculseul9.resultat3.Text = "/"
                    calculseul9.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul9.total.Text = "/"
                    calculseul9.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as the first form, for row 1 and for
                ' each row whose flag is 1.
                If chiffremultiple = 1 Then
                    calculseul9.m1.Text = nombrechiffre & " x"
                    calculseul9.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul9.m3.Text = nombrechiffre & " x"
                        calculseul9.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul9.m5.Text = nombrechiffre & " x"
                        calculseul9.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, run only when neither side attempt snapped: the piece is tried directly
        ' above an anchor, and the anchor's h side is tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The window is centred 53 px above the anchor at the same Left.
                                ' An anchor at Top 300 gives target Top 247, and a drop at Top 255
                                ' yields 255 - 300 + 53 = 8, which is inside the range.
                                If triangle56_5.Top - ctrl.Top + 53 <= 10 And triangle56_5.Top - ctrl.Top + 53 >= -10 And triangle56_5.Left - ctrl.Left <= 10 And triangle56_5.Left - ctrl.Left >= -10 Then

                                    ' Every couleur from 1 to 4 is accepted on the anchor's h
                                    ' side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 px above the anchor and is
                                        ' disabled. chiffre2h holds the anchor's number for
                                        ' pairing with chiffre1b.
                                        triangle56_5.Top = ctrl.Top - 53
                                        triangle56_5.Left = ctrl.Left
                                        triangle56_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub

                                    End If

                                End If


                            End If


                        End If

                    Next
                Next
            Next
            ' The left neighbour must be exactly at Left - 30 on the same Top and is tested on its
            ' d side with couleur 3 or 4; a match sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle56_5.Left - 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next
                Next
            End If
            ' The right neighbour must be exactly at Left + 30 on the same Top and is tested on
            ' its g side with couleur 2 or 4; a match also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle56_5.Left + 30) = ctrl3.Left And triangle56_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If


                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the collision check once more, this time guarding the spot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next


            ' In calculseul10, row 1 pairs the anchor's h number (chiffre2h) with chiffre1b, and
            ' row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calculseul10 As New calculseul
                calculseul10.Show()
                If operation = 1 Then
                    calculseul10.chiffre1.Text = chiffre2h
                    calculseul10.chiffre2.Text = chiffre1b
                    calculseul10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul10.chiffre1.Text = chiffre2h
                        calculseul10.chiffre2.Text = chiffre1b
                    Else
                        calculseul10.chiffre1.Text = chiffre1b
                        calculseul10.chiffre2.Text = chiffre2h
                    End If
                    calculseul10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul10.chiffre1.Text = chiffre2h
                        calculseul10.chiffre2.Text = chiffre1b
                    Else
                        calculseul10.chiffre1.Text = chiffre1b
                        calculseul10.chiffre2.Text = chiffre2h
                    End If
                    calculseul10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul10.chiffre1.Text = chiffre2h
                        calculseul10.chiffre2.Text = chiffre1b
                    Else
                        calculseul10.chiffre1.Text = chiffre1b
                        calculseul10.chiffre2.Text = chiffre2h
                    End If
                    calculseul10.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul10.chiffre3.Text = chiffre3d
                        calculseul10.chiffre4.Text = chiffre1g
                        calculseul10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul10.chiffre3.Text = chiffre3d
                            calculseul10.chiffre4.Text = chiffre1g
                        Else
                            calculseul10.chiffre3.Text = chiffre1g
                            calculseul10.chiffre4.Text = chiffre3d
                        End If
                        calculseul10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul10.chiffre3.Text = chiffre3d
                            calculseul10.chiffre4.Text = chiffre1g
                        Else
                            calculseul10.chiffre3.Text = chiffre1g
                            calculseul10.chiffre4.Text = chiffre3d
                        End If
                        calculseul10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul10.chiffre3.Text = chiffre3d
                            calculseul10.chiffre4.Text = chiffre1g
                        Else
                            calculseul10.chiffre3.Text = chiffre1g
                            calculseul10.chiffre4.Text = chiffre3d
                        End If
                        calculseul10.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul10.chiffre5.Text = chiffre4h
                        calculseul10.chiffre6.Text = chiffre1b
                        calculseul10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul10.chiffre5.Text = chiffre4h
                            calculseul10.chiffre6.Text = chiffre1b
                        Else
                            calculseul10.chiffre5.Text = chiffre1b
                            calculseul10.chiffre6.Text = chiffre4h
                        End If
                        calculseul10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul10.chiffre5.Text = chiffre4h
                            calculseul10.chiffre6.Text = chiffre1b
                        Else
                            calculseul10.chiffre5.Text = chiffre1b
                            calculseul10.chiffre6.Text = chiffre4h
                        End If
                        calculseul10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul10.chiffre5.Text = chiffre4h
                            calculseul10.chiffre6.Text = chiffre1b
                        Else
                            calculseul10.chiffre5.Text = chiffre1b
                            calculseul10.chiffre6.Text = chiffre4h
                        End If
                        calculseul10.signe3.Text = ":"
                    End If
                End If
                ' Rows 2 and 3 fall back to / with a disabled result box whenever their flag is
                ' still 0.
                If trd3 = 0 Then
                    calculseul10.chiffre3.Text = "/"
                    calculseul10.chiffre4.Text = "/"
                    calculseul10.resultat2.Text = "/"
                    calculseul10.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul10.chiffre5.Text = "/"
                    calculseul10.chiffre6.Text = "/"
                    calculseul10.resultat3.Text = "/"
                    calculseul10.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul10.total.Text = "/"
                    calculseul10.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul10.m1.Text = nombrechiffre & " x"
                    calculseul10.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul10.m3.Text = nombrechiffre & " x"
                        calculseul10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul10.m5.Text = nombrechiffre & " x"
                        calculseul10.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' A successful attempt that passed every later check raises compteurtriangle by one and
        ' shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was inside any window, so the piece returns to triangle56_2's Top and Left;
        ' its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_5.Top = triangle56_2.Top

            triangle56_5.Left = triangle56_2.Left
        End If


    End Sub
End Class
