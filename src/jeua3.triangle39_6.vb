' Handles the release of the draggable triangle piece triangle39_6 on the Panel1 board. It tries
' to snap the piece beside a piece already placed there, checks colour matches with its other
' neighbours, then opens a calculseul form showing the arithmetic pairs that the placement
' produced. Three placement attempts run in a fixed order, and each runs only if the earlier ones
' did not snap: 30 px to the right of an anchor, 30 px to its left, and 53 px below it. The scans
' treat any control whose Enabled is False as a placed piece, and the piece marks itself as placed
' in the same way. Form-level fields carry state between steps: couleur1 and chiffre are set
' before couleur_triangle and chiffrage are called, and couleur, chiffred, chiffreg and chiffreb
' are read right afterwards.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse button release over the piece. The body below the right-button branch
    ''' runs for any other button, so placement is judged where the piece was let go.
    ''' </summary>
    Private Sub triangle39_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_6.MouseUpEvent
        ' Button 2 is the right button. The handler leaves here, so the placement checks below do
        ' not run after the piece is hidden.
        If e.button = 2 Then 'clic droit
            triangle39_6.Visible = False
            ' triangle39_1's position is also where every rejected drop below sends triangle39_6
            ' back to.
            triangle39_1.Visible = True
            triangle39_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The placement checks still run for any button
        ' other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The tr flags are not declared in this handler, so they live beyond one event. They are
        ' cleared first so that a previous drop cannot decide which paths run or which rows the
        ' new form fills. Suffix 1, 2 and 3 belong to the first, second and third placement
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values this piece brings to each pairing. In every path chiffre1g is
        ' paired with a value read from a neighbour's d side, chiffre1d with a g side, and
        ' chiffre1h with a b side.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 9
        ' First attempt: builds the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and
        ' 5, which makes 183 names. Each name is compared with every control in Panel1, and a name
        ' with no matching control is simply passed over.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For example, a = 39 and b = 1 give "triangle39_1"; only a control whose Name
                ' equals this string takes part.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled). The piece's Top must also
                        ' be above socle1's Top minus the height of triangle1_1, so a drop lower
                        ' than that never snaps in this attempt.
                        If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur_triangle is
                            ' called right after, and couleur is then read as the colour for that
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' The snap window is ±10 px on both axes around the spot 30 px right
                            ' of the anchor at the same Top. Example: anchor at Left 100, Top 200
                            ' and a drop at Left 137, Top 195 give 137-130 = 7 and 195-200 = -5.
                            ' Both fall inside, so the piece moves to Left 130, Top 200.
                            If ((triangle39_6.Top - ctrl.Top <= 10) And (triangle39_6.Top - ctrl.Top >= -10) And (triangle39_6.Left - (ctrl.Left + 30) <= 10) And (triangle39_6.Left - (ctrl.Left + 30) >= -10)) Then
                                'triangle39_6 se faufile parfaitement dessous triangle
                                If couleur = 1 Or couleur = 4 Then


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre is built from the same suffix as couleur1, and
                                    ' chiffre2d is copied from chiffred as soon as chiffrage
                                    ' returns. It becomes the first operand, paired with
                                    ' chiffre1g.
                                    chiffrage()


                                    chiffre2d = chiffred


                                    ' Snapping writes exact coordinates, which the exact-equality
                                    ' neighbour tests below depend on. Disabling the piece makes
                                    ' every later scan for Enabled = False count it as placed.
                                    triangle39_6.Top = ctrl.Top
                                    triangle39_6.Left = ctrl.Left + 30
                                    triangle39_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next

            Next
        Next

        ' Right-hand neighbour check: only a placed odd-suffix piece exactly 30 px to the right at
        ' the same Top counts. There is no tolerance, because the piece now sits on exact
        ' coordinates.
        If trg1 = 1 Then
            'en haut à droite
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The neighbour's g side is read, since it faces this piece's side
                                ' whose value is chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                If ((triangle39_6.Left + 30 = ctrl2.Left) And (triangle39_6.Top = ctrl2.Top)) Then
                                    'triangle2 parfaitement posé 
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()


                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next
                Next


            Next
        End If

        ' Upper neighbour check: a placed odd-suffix piece whose Top is exactly 53 px smaller
        ' (higher on screen) with an equal Left. Its b side is paired with chiffre1h; colour 3 or
        ' 4 sets chiffre4b and trh1.
        If trg1 = 1 Then
            'au dessus à gauche
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()


                                If ((triangle39_6.Top - 53 = ctrl3.Top) And ((triangle39_6.Left = ctrl3.Left))) Then
                                    'triangle3 parfaitement posé 
                                    If couleur = 3 Or couleur = 4 Then


                                        ' As with the other sides, the b-side name feeds
                                        ' chiffrage, and chiffreb is read straight after into
                                        ' chiffre4b.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()


                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next

            Next
        End If

        'même triangle position presque identique
        For h = 1 To 61 Step 1
            ' Overlap check over names with even suffixes 2, 4 and 6: a placed one on exactly the
            ' same coordinates rejects the drop. It runs whether or not the piece snapped. The
            ' name test excludes triangle39_6 itself, which is now disabled at its own spot and
            ' would otherwise always match.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                ' The piece is re-enabled and returned to triangle39_1's
                                ' coordinates. Leaving here skips both the form and the counter,
                                ' even if neighbours were already recorded.
                                triangle39_6.Enabled = True
                                triangle39_6.Top = triangle39_1.Top
                                triangle39_6.Left = triangle39_1.Left
                                triangle39_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' A calculseul form opens only when the first attempt snapped. Its first row always holds
        ' the anchor pair; rows two and three are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then

            ' Each successful drop creates and shows its own new instance; its labels are filled
            ' after Show.
            Dim calculseulA As New calculseul

            calculseulA.Show()


            ' operation sets the operator for all three rows. 1 writes the pair as found with "+";
            ' 2 and 4 put the larger value first with "-" or ":"; 3 writes "x" with the order
            ' chosen at random.
            If operation = 1 Then

                calculseulA.chiffre1.Text = chiffre2d
                calculseulA.chiffre2.Text = chiffre1g
                calculseulA.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' When the two values are equal, the Else branch runs and chiffre1g goes first,
                ' which shows the same pair. Example: chiffre2d 2 against chiffre1g 6 is shown as
                ' 6 - 2.
                If chiffre2d > chiffre1g Then
                    calculseulA.chiffre1.Text = chiffre2d
                    calculseulA.chiffre2.Text = chiffre1g
                Else
                    calculseulA.chiffre1.Text = chiffre1g
                    calculseulA.chiffre2.Text = chiffre2d
                End If

                calculseulA.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd, which returns a value in [0,1), so 2*Rnd lies in [0,2).
                ' Adding 1 and truncating with Int yields 1 or 2. mul = 1 keeps the found order
                ' and 2 swaps it.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseulA.chiffre1.Text = chiffre2d
                    calculseulA.chiffre2.Text = chiffre1g
                Else
                    calculseulA.chiffre1.Text = chiffre1g
                    calculseulA.chiffre2.Text = chiffre2d
                End If

                calculseulA.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction, so the first
                ' operand is never the smaller one.
                If chiffre2d > chiffre1g Then
                    calculseulA.chiffre1.Text = chiffre2d
                    calculseulA.chiffre2.Text = chiffre1g
                Else
                    calculseulA.chiffre1.Text = chiffre1g
                    calculseulA.chiffre2.Text = chiffre2d
                End If

                calculseulA.signe1.Text = ":"

            End If


            ' Second row: the right-hand neighbour's g value, chiffre3g, against chiffre1d, with
            ' the same operator rules as the first row.
            If trd1 = 1 Then 'chiffre en haut à droite existe

                If operation = 1 Then


                    calculseulA.chiffre3.Text = chiffre3g
                    calculseulA.chiffre4.Text = chiffre1d
                    calculseulA.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseulA.chiffre3.Text = chiffre3g
                        calculseulA.chiffre4.Text = chiffre1d
                    Else
                        calculseulA.chiffre3.Text = chiffre1d
                        calculseulA.chiffre4.Text = chiffre3g
                    End If

                    calculseulA.signe2.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseulA.chiffre3.Text = chiffre3g
                        calculseulA.chiffre4.Text = chiffre1d
                    Else
                        calculseulA.chiffre3.Text = chiffre1d
                        calculseulA.chiffre4.Text = chiffre3g
                    End If

                    calculseulA.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseulA.chiffre3.Text = chiffre3g
                        calculseulA.chiffre4.Text = chiffre1d
                    Else
                        calculseulA.chiffre3.Text = chiffre1d
                        calculseulA.chiffre4.Text = chiffre3g
                    End If

                    calculseulA.signe2.Text = ":"

                End If

            End If


            ' Third row: the upper neighbour's b value, chiffre4b, against chiffre1h.
            If trh1 = 1 Then ' chiffre au dessus à gauche

                If operation = 1 Then


                    calculseulA.chiffre5.Text = chiffre4b
                    calculseulA.chiffre6.Text = chiffre1h
                    calculseulA.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculseulA.chiffre5.Text = chiffre4b
                        calculseulA.chiffre6.Text = chiffre1h
                    Else
                        calculseulA.chiffre5.Text = chiffre1h
                        calculseulA.chiffre6.Text = chiffre4b
                    End If

                    calculseulA.signe3.Text = "-"


                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so under operation 3 the three rows can
                    ' be swapped independently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseulA.chiffre5.Text = chiffre4b
                        calculseulA.chiffre6.Text = chiffre1h
                    Else
                        calculseulA.chiffre5.Text = chiffre1h
                        calculseulA.chiffre6.Text = chiffre4b
                    End If

                    calculseulA.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculseulA.chiffre5.Text = chiffre4b
                        calculseulA.chiffre6.Text = chiffre1h
                    Else
                        calculseulA.chiffre5.Text = chiffre1h
                        calculseulA.chiffre6.Text = chiffre4b
                    End If

                    calculseulA.signe3.Text = ":"

                End If
            End If


            'effacement si les chiffres sont egaux à 0
            If trd1 = 0 Then
                ' A row with no neighbour shows "/" in its operands and answer box, and that box
                ' is disabled, so only pairs that exist can be answered.
                calculseulA.chiffre3.Text = "/"
                calculseulA.chiffre4.Text = "/"
                calculseulA.resultat2.Text = "/"
                calculseulA.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseulA.chiffre5.Text = "/"
                calculseulA.chiffre6.Text = "/"
                calculseulA.resultat3.Text = "/"
                calculseulA.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when both extra rows are missing; with
            ' one neighbour present it stays usable.
            If (trd1 = 0) And (trh1 = 0) Then
                calculseulA.total.Text = "/"
                calculseulA.total.Enabled = False
            End If


            ' When chiffremultiple is 1, nombrechiffre & " x" (for example "3 x" when
            ' nombrechiffre is 3) goes into m1 and m2. It goes into m3/m4 or m5/m6 only when trd1
            ' or trh1 is set.
            If chiffremultiple = 1 Then
                calculseulA.m1.Text = nombrechiffre & " " & "x"
                calculseulA.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    calculseulA.m3.Text = nombrechiffre & " " & "x"
                    calculseulA.m4.Text = nombrechiffre & " " & "x"
                End If

                If trh1 = 1 Then
                    calculseulA.m5.Text = nombrechiffre & " " & "x"
                    calculseulA.m6.Text = nombrechiffre & " " & "x"
                End If

            End If


        End If

        ' Second attempt, reached only if the first did not snap: the piece snaps 30 px to the
        ' left of an odd-suffix anchor. The anchor's g side is read, with colour 2 or 4 accepted.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same ±10 px window as the first attempt, but centred on
                                ' ctrl.Left - 30. Example: anchor at Left 100 and a drop at Left
                                ' 75 give 75-70 = 5, inside, so the piece lands at Left 70.
                                If ((triangle39_6.Top - ctrl.Top <= 10) And (triangle39_6.Top - ctrl.Top >= -10) And (triangle39_6.Left - (ctrl.Left - 30) <= 10) And (triangle39_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    'triangle39_6 se faufile parfaitement dessous triangle


                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()


                                        chiffre2g = chiffreg


                                        triangle39_6.Top = ctrl.Top
                                        triangle39_6.Left = ctrl.Left - 30
                                        triangle39_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next

                Next
            Next


            ' Neighbour check for the second attempt: a placed odd-suffix piece exactly 30 px to
            ' the left at the same Top. Its d side is read, colour 1 or 4 is accepted, and the
            ' value is paired with chiffre1g through chiffre3d and trd2.
            If trg2 = 1 Then

                'en haut à droite
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If ((triangle39_6.Left - 30 = ctrl2.Left) And (triangle39_6.Top = ctrl2.Top)) Then
                                        'triangle2 parfaitement posé 
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' As in the first attempt, a colour mismatch undoes
                                            ' the snap, re-enables the piece and ends the handler.
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next


                Next
            End If

            ' Upper neighbour check, matching the first attempt's: 53 px higher with the same
            ' Left, b side, colour 3 or 4. It writes the same chiffre4b field, with trh2 as its
            ' flag.
            If trg2 = 1 Then

                'au dessus à gauche
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()


                                    If ((triangle39_6.Top - 53 = ctrl3.Top) And ((triangle39_6.Left = ctrl3.Left))) Then
                                        'triangle3 parfaitement posé 
                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()


                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'même triangle position presque identique
            For h = 1 To 61 Step 1
                ' Same overlap rejection as after the first attempt, now applied to the position
                ' left by the second attempt, whether snapped or raw.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form for the second attempt: the first row pairs the anchor's g value chiffre2g with
            ' chiffre1d, the second chiffre3d with chiffre1g, and the third chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim calculseulB As New calculseul

                calculseulB.Show()


                If operation = 1 Then

                    calculseulB.chiffre1.Text = chiffre2g
                    calculseulB.chiffre2.Text = chiffre1d
                    calculseulB.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' When the values are equal, chiffre1d goes first; the displayed pair is the
                    ' same either way.
                    If chiffre2g > chiffre1d Then
                        calculseulB.chiffre1.Text = chiffre2g
                        calculseulB.chiffre2.Text = chiffre1d
                    Else
                        calculseulB.chiffre1.Text = chiffre1d
                        calculseulB.chiffre2.Text = chiffre2g
                    End If

                    calculseulB.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Same coin flip as before: Int(2*Rnd()+1) is 1 or 2 and decides the operand
                    ' order for the multiplication row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseulB.chiffre1.Text = chiffre2g
                        calculseulB.chiffre2.Text = chiffre1d
                    Else
                        calculseulB.chiffre1.Text = chiffre1d
                        calculseulB.chiffre2.Text = chiffre2g
                    End If

                    calculseulB.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseulB.chiffre1.Text = chiffre2g
                        calculseulB.chiffre2.Text = chiffre1d
                    Else
                        calculseulB.chiffre1.Text = chiffre1d
                        calculseulB.chiffre2.Text = chiffre2g
                    End If

                    calculseulB.signe1.Text = ":"

                End If


                ' Filled only when a left-hand neighbour matched in this attempt.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculseulB.chiffre3.Text = chiffre3d
                        calculseulB.chiffre4.Text = chiffre1g
                        calculseulB.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseulB.chiffre3.Text = chiffre3d
                            calculseulB.chiffre4.Text = chiffre1g
                        Else
                            calculseulB.chiffre3.Text = chiffre1g
                            calculseulB.chiffre4.Text = chiffre3d
                        End If

                        calculseulB.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseulB.chiffre3.Text = chiffre3d
                            calculseulB.chiffre4.Text = chiffre1g
                        Else
                            calculseulB.chiffre3.Text = chiffre1g
                            calculseulB.chiffre4.Text = chiffre3d
                        End If

                        calculseulB.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulB.chiffre3.Text = chiffre3d
                            calculseulB.chiffre4.Text = chiffre1g
                        Else
                            calculseulB.chiffre3.Text = chiffre1g
                            calculseulB.chiffre4.Text = chiffre3d
                        End If

                        calculseulB.signe2.Text = ":"

                    End If


                End If


                ' Filled only when a matching neighbour was found 53 px above.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculseulB.chiffre5.Text = chiffre4b
                        calculseulB.chiffre6.Text = chiffre1h
                        calculseulB.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculseulB.chiffre5.Text = chiffre4b
                            calculseulB.chiffre6.Text = chiffre1h
                        Else
                            calculseulB.chiffre5.Text = chiffre1h
                            calculseulB.chiffre6.Text = chiffre4b
                        End If

                        calculseulB.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseulB.chiffre5.Text = chiffre4b
                            calculseulB.chiffre6.Text = chiffre1h
                        Else
                            calculseulB.chiffre5.Text = chiffre1h
                            calculseulB.chiffre6.Text = chiffre4b
                        End If

                        calculseulB.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculseulB.chiffre5.Text = chiffre4b
                            calculseulB.chiffre6.Text = chiffre1h
                        Else
                            calculseulB.chiffre5.Text = chiffre1h
                            calculseulB.chiffre6.Text = chiffre4b
                        End If

                        calculseulB.signe3.Text = ":"

                    End If
                End If


                'effacement si les chiffres sont egaux à 0
                If trd2 = 0 Then
                    ' Blanking follows the same rules as for the first attempt's form, keyed on
                    ' trd2 and trh2.
                    calculseulB.chiffre3.Text = "/"
                    calculseulB.chiffre4.Text = "/"
                    calculseulB.resultat2.Text = "/"
                    calculseulB.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseulB.chiffre5.Text = "/"
                    calculseulB.chiffre6.Text = "/"
                    calculseulB.resultat3.Text = "/"
                    calculseulB.resultat3.Enabled = False
                End If

                If (trd2 = 0) And (trh2 = 0) Then
                    calculseulB.total.Text = "/"
                    calculseulB.total.Enabled = False
                End If

                ' Same chiffremultiple labelling as the first form, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseulB.m1.Text = nombrechiffre & " " & "x"
                    calculseulB.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        calculseulB.m3.Text = nombrechiffre & " " & "x"
                        calculseulB.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh2 = 1 Then
                        calculseulB.m5.Text = nombrechiffre & " " & "x"
                        calculseulB.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If
        End If

        ' Third attempt, only when neither earlier attempt snapped: the piece snaps 53 px below an
        ' odd-suffix anchor with the same Left. The anchor's b side is read, with colour 3 or 4
        ' accepted, and paired with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The window is ±10 px around Top = anchor Top + 53 and Left =
                                ' anchor Left. Example: anchor at Top 200 and a drop at Top 260
                                ' give 260-200-53 = 7, inside, so the piece is set to Top 253.
                                If ((triangle39_6.Top - ctrl.Top - 53 <= 10) And (triangle39_6.Top - ctrl.Top - 53 >= -10) And (triangle39_6.Left - ctrl.Left <= 10) And (triangle39_6.Left - ctrl.Left >= -10)) Then
                                    'triangle39_6 se faufile parfaitement au dessus triangle
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()


                                        chiffre2b = chiffreb

                                        triangle39_6.Top = ctrl.Top + 53
                                        triangle39_6.Left = ctrl.Left
                                        triangle39_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next

                Next
            Next

            ' Neighbour checks for this attempt look only sideways. A piece 30 px to the left is
            ' read on its d side (colour 1 or 4) into chiffre3d and trd3; a piece 30 px to the
            ' right is read on its g side (colour 2 or 4) into chiffre4g and trh3.
            If trg3 = 1 Then

                'en haut à droite
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()


                                    If ((triangle39_6.Left - 30 = ctrl2.Left) And (triangle39_6.Top = ctrl2.Top)) Then
                                        'triangle2 parfaitement posé 
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' No piece above or below the snapped position is examined on this path; the third row
            ' comes from the right-hand side.
            If trg3 = 1 Then


                'au dessus à gauche
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()


                                    ' Exact equality again: the neighbour's Left must be exactly
                                    ' 30 px more than the piece's.
                                    If ((triangle39_6.Left + 30 = ctrl3.Left) And (triangle39_6.Top = ctrl3.Top)) Then
                                        'triangle3 parfaitement posé 
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()


                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'même triangle position presque identique
            For h = 1 To 61 Step 1
                ' The same overlap rejection runs a third time, after the third attempt's snap or
                ' on the raw drop position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And ctrl4.Name <> "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form rows for the third attempt: chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseulC As New calculseul

                calculseulC.Show()


                If operation = 1 Then

                    calculseulC.chiffre1.Text = chiffre2b
                    calculseulC.chiffre2.Text = chiffre1h
                    calculseulC.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calculseulC.chiffre1.Text = chiffre2b
                        calculseulC.chiffre2.Text = chiffre1h
                    Else
                        calculseulC.chiffre1.Text = chiffre1h
                        calculseulC.chiffre2.Text = chiffre2b
                    End If

                    calculseulC.signe1.Text = "-"


                ElseIf operation = 3 Then

                    ' Operand order for multiplication is drawn at random, as in the other forms.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseulC.chiffre1.Text = chiffre2b
                        calculseulC.chiffre2.Text = chiffre1h
                    Else
                        calculseulC.chiffre1.Text = chiffre1h
                        calculseulC.chiffre2.Text = chiffre2b
                    End If

                    calculseulC.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calculseulC.chiffre1.Text = chiffre2b
                        calculseulC.chiffre2.Text = chiffre1h
                    Else
                        calculseulC.chiffre1.Text = chiffre1h
                        calculseulC.chiffre2.Text = chiffre2b
                    End If

                    calculseulC.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then


                        calculseulC.chiffre3.Text = chiffre3d
                        calculseulC.chiffre4.Text = chiffre1g
                        calculseulC.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseulC.chiffre3.Text = chiffre3d
                            calculseulC.chiffre4.Text = chiffre1g
                        Else
                            calculseulC.chiffre3.Text = chiffre1g
                            calculseulC.chiffre4.Text = chiffre3d
                        End If

                        calculseulC.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseulC.chiffre3.Text = chiffre3d
                            calculseulC.chiffre4.Text = chiffre1g
                        Else
                            calculseulC.chiffre3.Text = chiffre1g
                            calculseulC.chiffre4.Text = chiffre3d
                        End If

                        calculseulC.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulC.chiffre3.Text = chiffre3d
                            calculseulC.chiffre4.Text = chiffre1g
                        Else
                            calculseulC.chiffre3.Text = chiffre1g
                            calculseulC.chiffre4.Text = chiffre3d
                        End If

                        calculseulC.signe2.Text = ":"

                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseulC.chiffre5.Text = chiffre4g
                        calculseulC.chiffre6.Text = chiffre1d
                        calculseulC.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calculseulC.chiffre5.Text = chiffre4g
                            calculseulC.chiffre6.Text = chiffre1d
                        Else
                            calculseulC.chiffre5.Text = chiffre1d
                            calculseulC.chiffre6.Text = chiffre4g
                        End If

                        calculseulC.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseulC.chiffre5.Text = chiffre4g
                            calculseulC.chiffre6.Text = chiffre1d
                        Else
                            calculseulC.chiffre5.Text = chiffre1d
                            calculseulC.chiffre6.Text = chiffre4g
                        End If

                        calculseulC.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculseulC.chiffre5.Text = chiffre4g
                            calculseulC.chiffre6.Text = chiffre1d
                        Else
                            calculseulC.chiffre5.Text = chiffre1d
                            calculseulC.chiffre6.Text = chiffre4g
                        End If

                        calculseulC.signe3.Text = ":"

                    End If
                End If


                'effacement egal à 0
                If trd3 = 0 Then
                    ' Blanking here uses trd3 and trh3, so the third row stays empty unless a
                    ' right-hand neighbour matched.
                    calculseulC.chiffre3.Text = "/"
                    calculseulC.chiffre4.Text = "/"
                    calculseulC.resultat2.Text = "/"
                    calculseulC.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseulC.chiffre5.Text = "/"
                    calculseulC.chiffre6.Text = "/"
                    calculseulC.resultat3.Text = "/"
                    calculseulC.resultat3.Enabled = False
                End If

                If (trd3 = 0 And trh3 = 0) Then
                    calculseulC.total.Text = "/"
                    calculseulC.total.Enabled = False
                End If

                ' Same chiffremultiple labelling as the other forms, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseulC.m1.Text = nombrechiffre & " " & "x"
                    calculseulC.m2.Text = nombrechiffre & " " & "x"


                    If trd3 = 1 Then
                        calculseulC.m3.Text = nombrechiffre & " " & "x"
                        calculseulC.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh3 = 1 Then
                        calculseulC.m5.Text = nombrechiffre & " " & "x"
                        calculseulC.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If

        End If


        ' Nothing snapped in any attempt, so the piece goes back to triangle39_1's position. It
        ' stays enabled, because this route never disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_6.Top = triangle39_1.Top
            triangle39_6.Left = triangle39_1.Left

        End If

        ' At most one of the three flags can be 1, since each later attempt runs only when the
        ' earlier ones failed. A successful drop raises compteurtriangle by one, and the updated
        ' count is written to compteur's Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
