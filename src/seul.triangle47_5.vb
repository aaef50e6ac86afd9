' Handles the release of a draggable triangle tile, triangle47_5, on a board in Panel1. A right
' click swaps it for its alternate tile. A left release tries to snap it edge to edge against
' tiles already fixed (disabled) on the board. Three placements are tried in order: to the right
' of a fixed tile, to its left, then on top of it. Each checks the colour codes of touching edges
' through couleur_triangle and reads their numbers through chiffrage, passing data through the
' shared fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A successful placement
' disables the tile, opens a new calculseul form with one exercise per matched edge pair using the
' current operation, and raises the placement counter; a colour mismatch or an overlap sends the
' tile back to triangle47_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle47_5; the tests below treat button 2 as right and 1
    ''' as left. Everything after the right-button branch runs for any button other than 2, although
    ''' _mouseDown is cleared only for button 1.
    ''' </summary>
    Private Sub triangle47_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_5.MouseUpEvent
        ' There is one form variable per placement attempt. Each later attempt runs only when the
        ' earlier ones did not snap, so at most one calculseul form is created and shown per
        ' release.
        Dim calcul, calcul1, calcul2 As calculseul

        ' Right button swaps this tile for triangle47_6 at its own position. The placement checks
        ' below do not run against triangle47_5.
        If e.button = 2 Then
            triangle47_5.Visible = False
            triangle47_6.Visible = True
            ' BringToFront keeps the newly shown triangle47_6 above any Panel1 control that
            ' overlaps it.
            triangle47_6.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields, so they must be cleared on every release or a previous
        ' drop would leak into this one. Suffixes 1, 2 and 3 belong to the right-of, left-of and
        ' on-top attempts; trg marks the snap itself, trd a side contact and trh a contact with
        ' the tile beneath.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The dragged tile's own edge numbers: 3 on its left edge (g), 7 on its right edge (d) and
        ' 2 on its bottom (b). Each exercise pairs one of these with the number on the touching
        ' edge of a neighbour, as the neighbour geometry below shows.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 2

        ' Attempt 1 looks for a fixed tile whose right side this tile can sit against. Names are
        ' built for every index 1 to 61 with suffix 2, 4 or 6, which gives 183 names, and each is
        ' compared with every control in Panel1. Only even-suffixed tiles are candidates here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a control as already placed. The Top test
                        ' skips fixed tiles whose Top is not strictly above socle1.Top minus the
                        ' height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle12_4" becomes "coul12_4d". couleur1 is set just before
                            ' couleur_triangle runs and couleur is tested after it, so this order
                            ' must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Snap window: this tile's Top must be within 10 px of the candidate's
                            ' Top, and its Left within 10 px of the candidate's Left + 30, the
                            ' offset at which two tiles sit side by side. Example: a candidate at
                            ' Left 200, Top 100 and a drop at Left 236, Top 95 give differences 6
                            ' and -5, so the tile snaps to (230, 100).
                            If (triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10) And (triangle47_5.Left - (ctrl.Left + 30) <= 10 And triangle47_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 2 and 4 are accepted on the candidate's d
                                ' edge. Any other code returns the tile to triangle47_2's position
                                ' and ends the handler with nothing counted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same edge name as couleur1, and chiffred is
                                    ' read straight after chiffrage, so the call must stay between
                                    ' these two lines.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The drop is aligned exactly to (candidate Top, candidate
                                    ' Left + 30). The neighbour and overlap tests below use exact
                                    ' equality and rely on this alignment.
                                    triangle47_5.Top = ctrl.Top
                                    triangle47_5.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as fixed, the same state the
                                    ' candidates were selected by.
                                    triangle47_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, look for a disabled even-suffixed tile exactly 30 px to its right
        ' on the same Top, whose g edge must show colour 1 or 4. Exact coordinates are used
        ' because both tiles sit on snapped positions, and no socle1 limit applies here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The neighbour must sit exactly one step right, at Left + 30. A
                                ' tile 1 px off does not count, and then no second exercise is
                                ' produced.
                                If ((triangle47_5.Left + 30) = ctrl2.Left) And triangle47_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap. The tile returns to
                                        ' triangle47_2's position and is re-enabled, because the
                                        ' snap above had already disabled it.
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Look for the tile directly below: a disabled even-suffixed tile 53 px lower at the same
        ' Left. Its h edge number becomes chiffre4h and is paired with this tile's bottom number.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If ((triangle47_5.Top + 53) = ctrl3.Top) And triangle47_5.Left = ctrl3.Left Then
                                    ' Colour codes 1 to 4 are all accepted on the lower tile's h
                                    ' edge; only a code outside that range undoes the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: any disabled tile with an odd suffix (1, 3 or 5) at exactly this tile's
        ' position cancels the drop. It runs even when the snap failed, and then compares the raw
        ' drop position. The name test excludes triangle47_5 itself, which the pattern produces
        ' when h is 47 and i is 5.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                triangle47_5.Enabled = True
                                triangle47_5.Top = triangle47_2.Top
                                triangle47_5.Left = triangle47_2.Left
                                triangle47_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Success path of attempt 1. A new calculseul form is created for each successful drop and
        ' shown before its fields are filled. Timer2 is started and valide is set to "1" at the
        ' same moment.
        If trg1 = 1 Then

            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' The first exercise pairs the left neighbour's d number with this tile's left number.
            ' operation 1 adds in that order. Operations 2 and 4 put the value that compares
            ' greater first, for example 5 and 3 give 5 - 3, and equal values keep this tile's
            ' number first. Operation 3 multiplies in random order. Any other operation value
            ' leaves these fields as the form sets them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so Rnd() * 2 + 1 lies in [1, 3) and Int gives 1
                ' or 2. With 1 the neighbour's number goes first; with 2 this tile's number goes
                ' first. Randomize reseeds from the system timer on each call.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' A second exercise is built only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this tile's right number, under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' A third exercise is built only when the tile below matched. It pairs that tile's h
            ' number with this tile's bottom number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Exercises whose contact was not found are blanked with "/" and their result box is
            ' disabled. The total is disabled only when both the second and third exercises are
            ' missing, so a single exercise has no total to enter.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets nombrechiffre followed by " x" in
            ' its m label. m1 and m2 are always filled; m3 to m6 are filled only for exercises
            ' that exist.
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
        End If


        ' Attempt 2 runs only when attempt 1 did not snap. It looks for a fixed tile whose left
        ' side this tile can sit against, so the window is centred 30 px left of the candidate.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the candidate's g edge is read, because this tile
                                ' touches the candidate's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 - 170 = -5 and 108 - 100 = 8, so the tile
                                ' snaps to (170, 100).
                                If (triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10) And (triangle47_5.Left - (ctrl.Left - 30) <= 10 And triangle47_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_5.Top = ctrl.Top
                                        triangle47_5.Left = ctrl.Left - 30
                                        triangle47_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the left-side attempt placed the
                                        ' tile. This handler sets it but neither reads nor clears
                                        ' it.
                                        gauche = 1
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look on the other side: a disabled even-suffixed tile exactly 30 px to the left on
            ' the same Top, whose d edge must show 2 or 4. Its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If ((triangle47_5.Left - 30) = ctrl2.Left) And triangle47_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for the tile below under the same rule as in attempt 1. Its number goes into
            ' the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If ((triangle47_5.Top + 53) = ctrl3.Top) And triangle47_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as after attempt 1, now checking the snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Success path of attempt 2. The first exercise pairs the right neighbour's g number
            ' with this tile's right number. The second pairs the left neighbour's d number with
            ' this tile's left number.
            If trg2 = 1 Then
                calcul1 = New calculseul
                calcul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same 1-or-2 draw as in attempt 1 decides which operand is shown first.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If

                ' The second exercise exists only when the left-hand neighbour matched, and it
                ' follows the same greater-first rule for operations 2 and 4.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If

                ' The third exercise uses the tile below, exactly as in attempt 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' The same blanking rule applies to contacts that were not found.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, limited to exercises that exist.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side attempt snapped. It places the tile on top of a
        ' fixed tile, reading the candidate's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Snap window: Top must be within 10 px of 53 px above the
                                ' candidate's Top, and Left within 10 px of the candidate's Left.
                                ' Example: a candidate at Top 300, Left 120 and a drop at Top 250,
                                ' Left 125 give (250 - 300) + 53 = 3 and 5, so the tile snaps to
                                ' Top 247, Left 120.
                                If ((triangle47_5.Top - ctrl.Top) + 53 <= 10 And (triangle47_5.Top - ctrl.Top) + 53 >= -10) And (triangle47_5.Left - ctrl.Left <= 10 And triangle47_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is placed exactly 53 px above the candidate,
                                        ' the same vertical step the tile-below tests use.
                                        triangle47_5.Top = ctrl.Top - 53
                                        triangle47_5.Left = ctrl.Left
                                        triangle47_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side contacts after stacking: a tile 30 px to the left must show 2 or 4 on its d
            ' edge, and its number goes into chiffre3d. The next search checks the right side. A
            ' match on either side sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If ((triangle47_5.Left - 30) = ctrl2.Left) And triangle47_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-side contact: a tile 30 px to the right must show 1 or 4 on its g edge, and
            ' its number goes into chiffre3g. A mismatch undoes the placement like the other
            ' checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If ((triangle47_5.Left + 30) = ctrl3.Left) And triangle47_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, checking the position 53 px above the lower tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Success path of attempt 3. The first exercise pairs the lower tile's h number with
            ' this tile's bottom number. The second, when trd3 is set, pairs chiffre3d with this
            ' tile's left number.
            If trg3 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same random order draw applies to multiplication here.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' The second exercise follows the greater-first rule for operations 2 and 4, as in
                ' the other attempts.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing contacts are blanked and their boxes disabled, as after the other
                ' attempts.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiplier labels are filled only for exercises that exist.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows by one per successful placement, whichever attempt produced it, and
        ' its value is written into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no attempt snapped, the tile returns to triangle47_2's position. Paths that failed
        ' a colour or overlap check have already left the handler before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_5.Top = triangle47_2.Top
            triangle47_5.Left = triangle47_2.Left
        End If

    End Sub


End Class
