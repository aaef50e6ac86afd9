' Handles the release of the draggable triangle piece triangle25_2 on Panel1. A right release
' swaps it for triangle25_3; any other release tries to snap it next to a disabled odd-column
' triangle. The attempts run in a fixed order: to the right of such a triangle, then to its left,
' then below it. The first target within 10 pixels whose facing colour code is accepted moves the
' piece onto the grid and disables it. The piece's other two sides are then checked against
' further neighbours, and it is checked for overlap with disabled even-column pieces; any mismatch
' sends it back to triangle25_1's position. On success a new calculseul instance is filled with up
' to three operand rows and the counter goes up. Shared fields carry data into couleur_triangle
' and chiffrage and back out of them.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Fires for any mouse button, and the placement checks below do not run after a right release.
    ''' A right click hides this piece and shows triangle25_3 at the front in its place.
    ''' </summary>
    Private Sub triangle25_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_2.MouseUpEvent

        ' Button codes follow the ActiveX convention this control's event uses: 2 is the right
        ' button and 1 the left. The swap exits before any flag is reset, so a right release
        ' leaves the flags and counter from the previous drop as they were.
        If e.button = 2 Then
            triangle25_2.Visible = False
            triangle25_3.Visible = True
            ' BringToFront puts triangle25_3 on top of the z-order, so it draws over any control
            ' overlapping the spot the hidden piece occupied.
            triangle25_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. A middle or other button still runs all
        ' the placement logic below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ''''''''''''''''''''''''''''''''''' triangle à droite du calque supérieur '''''''''''''''''''''''''''''''''''''''''''

        trg1 = 0
        ' These flags and trg1 record what this drop matched. trg1, trg2 and trg3 mark a snap by
        ' the right, left and bottom rule; the trd and trh flags of the same number mark the two
        ' extra neighbour matches for that rule. They are not declared in this method, so they
        ' must be zeroed on every drop, or an earlier success would leak into the form and the
        ' counter.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed partner operands. When the calculseul form is filled, every d-face value read
        ' below is paired with chiffre1g, every g-face value with chiffre1d, and every b-face
        ' value with chiffre1h.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 9

        ' Builds each name triangle<row>_<col> for rows 1 to 61 and odd columns 1, 3 and 5, then
        ' looks for it by a linear pass over every panel child. A name with no matching control
        ' simply finds nothing. That is 183 names, each times the panel's control count, on every
        ' scan.
        For a = 1 To 61 'lire les lignes
            For b = 1 To 5 Step 2 'lire les colonnes, un triangle sur deux
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled targets count, and only while the piece's Top lies above
                        ' socle1.Top minus one triangle height. A drop at or below that line skips
                        ' every snap scan, so no flag is set and the final check sends the piece
                        ' back.
                        If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so for
                            ' triangle12_3 couleur1 becomes "coul12_3d". A length of 12 is more
                            ' than any suffix here needs, and Mid returns what remains. The
                            ' trailing letter is the only difference between the d, g and b
                            ' lookups made in this method.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 set, and the test below
                            ' reads couleur right after it. The call comes before the distance
                            ' test, so it runs for every disabled odd-column control, whether near
                            ' or not.
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes around the spot 30 pixels
                            ' right of the target. Example: with a target at Left 100, Top 200 and
                            ' the piece dropped at Left 137, Top 195, 137−130 = 7 and 195−200 = −5
                            ' are both inside. The piece therefore snaps to Left 130, Top 200.
                            If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left + 30) <= 10 And triangle25_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' This d face accepts only codes 1 and 4. Across all the rules
                                ' here, code 4 is accepted by every face, 1 only on d, 3 only on g
                                ' and 2 only on b.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key that
                                    ' the colour lookup used, and the d-face value is read from
                                    ' chiffred right after.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle25_2.Top = ctrl.Top
                                    triangle25_2.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state the scans test
                                    ' for on other controls. Setting trg1 enables the neighbour
                                    ' checks and keeps the left and bottom rules from running.
                                    triangle25_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on a near target sends the piece back to
                                    ' triangle25_1's position and abandons the drop at once. The
                                    ' later rules, the form and the counter are all skipped.
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Neighbour checks use exact equality, because the piece already sits on the grid. This
        ' one looks for a disabled odd-column control exactly 30 pixels further right on the same
        ' row and tests its g face, accepting codes 3 and 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2 'un triangle sur deux
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_2.Left + 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept apart from chiffre2d so the form can show a second
                                        ' operand row. trd1 decides whether that row or "/"
                                        ' placeholders are shown.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour mismatch re-enables the piece, because it
                                        ' was disabled at the snap. trg1 stays 1, but Exit Sub
                                        ' ends the drop before the form or the counter use it.
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Checks a disabled odd-column control exactly 53 pixels above at the same Left, tested on
        ' its b face with codes 2 or 4. The bottom rule uses the same 53-pixel step when it places
        ' a piece under its target.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2 'un triangle sur deux
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Paired with chiffre1h in the third operand row. The left
                                        ' rule writes the same field, but only one rule's
                                        ' above-check can run per drop.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: the drop is rejected if any disabled control in even columns 2, 4 or 6
        ' sits exactly on the piece's position. The name test leaves out triangle25_2 itself,
        ' which is now disabled and would otherwise always match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2 'un triangle sur deux
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                ' The return also undoes the Enabled = False set at the snap, so
                                ' the piece can be dragged again.
                                triangle25_2.Enabled = True
                                triangle25_2.Top = triangle25_1.Top
                                triangle25_2.Left = triangle25_1.Left
                                triangle25_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Only a snapped right placement builds the exercise form. A fresh calculseul instance is
        ' created and shown each time, so successive successful drops each open their own
        ' instance.
        If trg1 = 1 Then
            Dim calculseul1 = New calculseul
            calculseul1.Show()
            ' Each rule that snaps starts Timer2 and sets valide.Text to "1" in the same way.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives '+', 2 '-', 3 'x' and 4 ':'. Any other value
            ' leaves signe1 and the first row's operands unset.
            If operation = 1 Then
                ' The first row pairs the target's d value with the fixed chiffre1g. For '+', the
                ' target's value is shown first.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' the larger value goes first. Example: with chiffre2d at 5, 5 > 9 fails,
                ' so the row reads 9 - 5. Equal values take the Else path, which shows the same
                ' pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd lies in [0,1), so
                ' Int(2*Rnd()+1) is 1 or 2 with equal odds. This coin picks the operand order only
                ' for 'x', where order does not change the product.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair larger first, in the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g value chiffre3g with chiffre1d, using
            ' the same four-way sign logic. Example: with operation 2 and chiffre3g at 2, 2 > 4
            ' fails and the row reads 4 - 2.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' The third row pairs the above-neighbour value chiffre4b with chiffre1h, again larger
            ' first for '-' and ':'.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' A row whose neighbour was not found is filled with "/" and its result box is
            ' disabled. The first row never gets this treatment, because the snap itself is its
            ' match.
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
            ' The total box is disabled only when both extra rows are missing, which means the
            ' drop matched a single side.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand label gets the prefix nombrechiffre
            ' followed by " x"; for example, 10 gives "10 x". Labels of missing rows keep whatever
            ' they held.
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

        '''''''''''''''''''''''''''''''''' triangle à gauche du calque supérieur '''''''''''''''''''''''''''''''

        If trg1 = 0 Then
            ' Left rule, tried only when the right rule found nothing. It uses the same scan and
            ' ±10 window, but the target spot is 30 pixels left of the control and the g face is
            ' tested with codes 3 or 4.
            For a = 1 To 61 'lire les lignes
                For b = 1 To 5 Step 2 'lire les colonnes, un triangle sur deux
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle25_2.Top - ctrl.Top <= 10 And triangle25_2.Top - ctrl.Top >= -10 And triangle25_2.Left - (ctrl.Left - 30) <= 10 And triangle25_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_2.Top = ctrl.Top
                                        triangle25_2.Left = ctrl.Left - 30
                                        triangle25_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is never cleared in this
                                        ' method, so it keeps its value across later drops.
                                        gauche = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now 30 pixels left of its target, the other horizontal neighbour is a
            ' control exactly 30 pixels further left. It is tested on its d face, accepting codes
            ' 1 or 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'un triangle sur deux
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The above-neighbour check is the same as in the right rule: 53 pixels up, same Left,
            ' b face.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'un triangle sur deux
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the right rule. It runs even when trg2 is 0; the piece has
            ' not moved then, so only an exact match with a disabled even-column control sends it
            ' back.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'un triangle sur deux
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the right rule with the pairs remapped: chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 = New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' The same "/" placeholders and disabled result boxes are used for rows this rule
                ' did not match.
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

        '''''''''''''''''''''''''''''''''' triangle en bas du calque supérieur '''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 0 And trg2 = 0 Then
            ' Bottom rule, tried only when neither horizontal rule snapped. The target spot is 53
            ' pixels below the control at the same Left, and the b face is tested with codes 2 or
            ' 4. Example: a target at Top 200 and a piece at Top 258 give 258−200−53 = 5, inside
            ' the window, so the piece lands at Top 253.
            For a = 1 To 61 'lire les lignes
                For b = 1 To 5 Step 2 'lire les colonnes, un triangle sur deux
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle25_2.Top - ctrl.Top - 53 <= 10 And triangle25_2.Top - ctrl.Top - 53 >= -10 And triangle25_2.Left - ctrl.Left <= 10 And triangle25_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle25_2.Top = ctrl.Top + 53
                                        triangle25_2.Left = ctrl.Left
                                        triangle25_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below a target, the piece's horizontal neighbours are checked instead of one above.
            ' Here that is a control 30 pixels to the left on its d face; the next check takes one
            ' 30 pixels to the right on its g face.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'un triangle sur deux
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle25_2.Left - 30 = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour's value goes to chiffre4g and sets trh3. In this rule,
            ' therefore, the third row holds a horizontal neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'un triangle sur deux
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle25_2.Left + 30 = ctrl3.Left And triangle25_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard again, run whether or not the bottom rule snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'un triangle sur deux
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And ctrl4.Name <> "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs for this rule: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 = New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' The third row uses chiffre4g, the right neighbour's g value, paired with
                ' chiffre1d.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

        ' Reached only if no rule rejected the drop with Exit Sub. With no snap at all, the piece
        ' returns to triangle25_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_2.Top = triangle25_1.Top
            triangle25_2.Left = triangle25_1.Left
        End If

        ' At most one of the three flags can be 1, because each later rule runs only when the
        ' earlier ones failed. A successful drop therefore adds exactly one to compteurtriangle,
        ' and the label is refreshed from it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
