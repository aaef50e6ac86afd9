' Handles the end of a drag of the piece triangle61_4 on Panel1. A right click swaps it for
' triangle61_5. A left release tries to snap it against an already placed piece and then builds an
' arithmetic exercise from the values on the touching edges. Three placement attempts run in
' order: to the right of a placed piece, to its left, then below it, and each later attempt runs
' only if no earlier one snapped. Values pass between steps through shared fields: couleur1 or
' chiffre is set before couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg
' or chiffreb is read afterwards. A snapped piece opens a calculseul form with one row per
' touching edge and increments the compteur counter, while a refused drop moves the piece back to
' triangle61_1's position.
Imports System.Resources

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Button 2 is the right button and button 1 the
    ''' left. Any other button skips the _mouseDown reset but still runs all the placement logic
    ''' below.
    ''' </summary>
    Private Sub triangle61_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_4.MouseUpEvent

        ' A right click hides this piece and shows triangle61_5 on top. Its position is not changed
        ' here, and the checks below do not run for triangle61_4.
        If e.button = 2 Then
            triangle61_4.Visible = False
            ' BringToFront puts triangle61_5 above the other controls of its container, so it is
            ' drawn over the hidden piece.
            triangle61_5.Visible = True
            triangle61_5.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            _mouseDown = False

        End If

        ' The nine flags record, for each of the three attempts, whether the piece snapped (trg),
        ' whether a second-row neighbour was found (trd) and whether a third-row neighbour was
        ' found (trh). They are not locals, so they must be zeroed here or the previous drop's
        ' values would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own operands, reassigned on every drop. chiffre1g is always paired
        ' with a value read from a neighbour's d side, chiffre1d with one read from a g side, and
        ' chiffre1h with one read from a b side.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 5
      ' First attempt: look for a placed piece whose position shifted 30 pixels right lies within
      ' 10 pixels of this piece. Only names ending in _1, _3 and _5 for indices 1 to 61 are tried.
      ' Each name is looked up by scanning every control of Panel1.
      For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already fixed on the board, because
                        ' snapping disables a piece, as done below. The height test allows
                        ' snapping only while this piece's Top is more than one triangle1_1 height
                        ' above socle1. For example, with socle1.Top at 500 and a height of 53,
                        ' Top must be below 447.
                        If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' trailing letter d, g or b follows the side of the neighbour being
                            ' tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 has to be set
                            ' before it.
                            Call couleur_triangle()
                            ' Worked example: a neighbour at Left 100, Top 200 gives a target Left
                            ' of 130. A drop at Left 137, Top 195 differs by 7 and -5, both inside
                            ' the ±10 window, so it matches and the piece is moved exactly onto
                            ' 130, 200.
                            If triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And triangle61_4.Left - (ctrl.Left + 30) <= 10 And triangle61_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 3 and 4 accept a piece on this side. Any other
                                ' code sends the piece back to triangle61_1's position and leaves
                                ' the method with no dialog and no counter increment.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and its result is taken from
                                    ' chiffred, so the name is rebuilt with the same d suffix
                                    ' before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates matter because the neighbour checks and
                                    ' the overlap check below compare with exact equality, not
                                    ' with the ±10 window.
                                    triangle61_4.Top = ctrl.Top
                                    triangle61_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed, which is what the
                                    ' Enabled = False tests look for. It is also why the overlap
                                    ' scan below must skip triangle61_4 by name.
                                    triangle61_4.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    Exit Sub


                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        If trg1 = 1 Then ' triangle de droite
            ' With the piece snapped, look for a placed piece exactly 30 pixels to its right on
            ' the same row. Its g-side code must be 1 to 4, and its value becomes chiffre3g, the
            ' second row's operand.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality can match only because the snap above put the
                                ' piece on coordinates derived from a neighbour's position.
                                If triangle61_4.Left + 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A neighbour with an unaccepted code undoes the snap: the
                                        ' piece goes back to triangle61_1's position and is
                                        ' re-enabled so it can be dragged again. trg1 stays 1, but
                                        ' Exit Sub skips the dialog and the counter.
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next ctrl2

                Next d

            Next c

        End If


        If trg1 = 1 Then ' triangle du bas
            ' Third row: a placed piece at the same Left whose Top is 53 less, which is one row
            ' higher on screen. Its b-side code must be 2 or 4, and its value becomes chiffre4b.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f


        End If

        '''''''''''''''remise à zéro des triangles 
        For h = 1 To 61
            ' Overlap check: a fixed piece named with suffix _2, _4 or _6 at exactly this piece's
            ' position means the cell is taken, so the drop is cancelled. triangle61_4 is itself
            ' one of those names and is disabled after a snap, hence the name exclusion. This scan
            ' runs even when the first attempt did not snap.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                ' Cancelling here returns before any dialog or counter update,
                                ' even though trg1 or the neighbour flags may already be 1.
                                triangle61_4.Enabled = True

                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next ctrl4

            Next i

        Next h

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles de droite

        If trg1 = 1 Then

            ' One calculseul form is created for a successful attempt and shown modelessly. Show
            ' returns at once, so the fields are filled while the form is already on screen.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division shown as ":". Any other value leaves chiffre1, chiffre2 and signe1 as
            ' calculseul created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction and division the operand that is larger by the > comparison goes
                ' first. For example, chiffre2d = 3 and chiffre1g = 6 show 6 - 3 rather than 3 -
                ' 6.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' The multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2 with about equal odds. A draw of 1 puts
                ' the neighbour's value first, and Randomize reseeds before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then


                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = ":"

            End If


            ' The second row pairs the right-hand neighbour's chiffre3g with this piece's
            ' chiffre1d, using the same sign and ordering rules as the first row.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, again with the
            ' same rules.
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
                    mul = Int((2 * Rnd()) + 1)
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


            ' A row without a neighbour is filled with "/" and its answer box is disabled, so only
            ' rows backed by a real neighbour can be answered.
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

            ' total is disabled only when both extra rows are missing, that is, when the exercise
            ' has a single row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the m
            ' labels of each filled row; with nombrechiffre 10 a label reads "10 x". The m labels
            ' of missing rows are left untouched.
            If chiffremultiple = 1 Then ''''''''''''''''''''''''''''''''''''''''''''choix quand nombre avec plus de 2 chiffres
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
        ' Second attempt, run only if the first did not snap. Everything down to the matching End
        ' If sits inside this If, including this attempt's overlap check and dialog. The target
        ' point is 30 pixels left of a placed piece, and that piece's g-side code must be 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' With a neighbour at Left 100 the target Left is 70, so a drop at
                                ' Left 62 (difference -8) matches and snaps to 70.
                                If triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And triangle61_4.Left - (ctrl.Left - 30) <= 10 And triangle61_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_4.Top = ctrl.Top
                                        ' The piece's Left is derived from the neighbour's, so the
                                        ' later exact comparisons at Left - 30 and in the overlap
                                        ' check line up.
                                        triangle61_4.Left = ctrl.Left - 30
                                        triangle61_4.Enabled = False
                                        trg2 = 1
                                        ' Unlike the trg flags, gauche is never cleared in this
                                        ' method; only this attempt sets it.
                                        gauche = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b

            Next a

        If trg2 = 1 Then ' triangle de droite
            ' This looks 30 pixels to the left of the snapped piece. It reads that neighbour's d
            ' side, accepting codes 3 or 4, into chiffre3d.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                Call couleur_triangle()
                                If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd2 = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next ctrl2

                Next d

            Next c

        End If

        If trg2 = 1 Then ' triangle du bas
            ' The same upward check as in the first attempt, filling chiffre4b and trh2.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f


        End If

        '''''''''''''''remise à zéro des triangles 
        For h = 1 To 61
            ' The same overlap check as after the first attempt; here it runs only inside the
            ' second attempt's branch.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                triangle61_4.Enabled = True

                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If


                    End If


                Next ctrl4

            Next i

        Next h
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangle de gauche

        If trg2 = 1 Then

            ' Dialog for the second attempt: row 1 pairs chiffre2g with chiffre1d, row 2 chiffre3d
            ' with chiffre1g, and row 3 chiffre4b with chiffre1h. The sign and ordering rules
            ' match the first dialog.
            Dim calculseul2 As New calculseul
            calculseul2.Show()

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
                mul = Int((2 * Rnd()) + 1)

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
                    mul = Int((2 * Rnd()) + 1)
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Missing rows are blanked and disabled exactly as in the first dialog.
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

            If chiffremultiple = 1 Then '''''''''''''''''''''''''''''''''''''''''''''''''''''''pour multiplications à plusieurs chiffres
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

        ' Third attempt, run only when neither side snap worked: the piece is placed under a fixed
        ' piece, whose b side must carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The 53-pixel row step is subtracted before the ±10 test. A
                                ' neighbour at Top 200 and a drop at Top 258 give 258 - 200 - 53 =
                                ' 5, which matches, so the piece snaps to Top 253 at the
                                ' neighbour's Left.
                                If triangle61_4.Top - ctrl.Top - 53 <= 10 And triangle61_4.Top - ctrl.Top - 53 >= -10 And triangle61_4.Left - ctrl.Left <= 10 And triangle61_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is set to the neighbour's Top plus 53, the same row
                                        ' step the upward checks use.
                                        triangle61_4.Top = ctrl.Top + 53
                                        triangle61_4.Left = ctrl.Left
                                        triangle61_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b

            Next a


        '''''''''''''''''''''''''''''triangle du haut/

        If trg3 = 1 Then ' triangle de droite
            ' For a piece placed below, the second row comes from the piece 30 pixels to its left.
            ' That piece's d side must have code 3 or 4, and its value goes into chiffre3d.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                Call couleur_triangle()
                                If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd3 = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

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
            ' The third row comes from the piece 30 pixels to its right. Its g side must have code
            ' 1 to 4, and its value goes into chiffre4g, so here trh3 marks a side neighbour
            ' rather than one above.
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle61_4.Left + 30 = ctrl3.Left And triangle61_4.Top = ctrl3.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1

                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True

                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f

        End If

        ' The overlap check again. It sits inside the third attempt's branch, so it runs only when
        ' neither earlier attempt snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                triangle61_4.Enabled = True

                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next ctrl4

            Next i

        Next h
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''triangles du haut

        If trg3 = 1 Then

            ' Dialog for the third attempt: row 1 pairs chiffre2b with chiffre1h, row 2 chiffre3d
            ' with chiffre1g, and row 3 chiffre4g with chiffre1d.
            Dim calculseul3 As New calculseul
            calculseul3.Show()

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
                mul = Int((2 * Rnd()) + 1)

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
                    mul = Int((2 * Rnd()) + 1)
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Missing rows are blanked and disabled as in the other two dialogs.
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

            If chiffremultiple = 1 Then '''''''''''''''''''''''''''''''''''''''''''''''''''''''pour multiplications à plusieurs chiffres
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

        ' If no attempt snapped, the piece returns to triangle61_1's position and stays enabled
        ' for another try; no dialog was opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_4.Top = triangle61_1.Top
            triangle61_4.Left = triangle61_1.Left
        End If
        ' A successful drop counts once, since each later attempt runs only when the earlier trg
        ' flags are 0, so at most one of them is 1. Drops refused by a colour code or by the
        ' overlap check leave the method earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
