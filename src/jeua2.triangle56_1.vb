' Handles the release of the draggable triangle piece triangle56_1 inside Panel1: a right click
' swaps it for triangle56_2, and a left release tries to snap it against a triangle already fixed
' on the board. Three attach modes are tried in order: next to a fixed piece on one side, then on
' the other side, then above one. The first mode that snaps sets trg1, trg2 or trg3, and
' exact-position scans then look for up to two more touching neighbours. Before each check, a side
' key is stored in couleur1 or chiffre, and couleur, chiffred, chiffreg or chiffreh are read right
' after couleur_triangle() or chiffrage() run. A colour mismatch or an overlap with another fixed
' piece sends the piece back to triangle56_2's coordinates and leaves the handler; a snap opens a
' calculseul form with one to three number pairs joined by the sign chosen by the shared field
' operation, and raises the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works only through shared fields, so each release first clears its flags; after a successful
    ''' snap the piece is left disabled, and the scans treat any control with Enabled = False as a
    ''' piece fixed on the board.
    ''' </summary>
    Private Sub triangle56_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_1.MouseUpEvent
        ' Button 2 is the right mouse button; it swaps this piece for triangle56_2. The placement
        ' checks below do not run afterwards.
        If e.button = 2 Then
            triangle56_1.Visible = False
            triangle56_2.Visible = True
            ' BringToFront puts the swapped-in piece above any overlapping control in Panel1 so it
            ' is drawn on top.
            triangle56_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a button value other than 1 or 2 leaves the flag
        ' as it is but still runs the placement checks below.
        If e.button = 1 Then _mouseDown = False

        '***********************************************************
        'si le triangle 2-dimes est positionné à gauche 1er triangle
        '***********************************************************

        trg1 = 0
        ' These flags are cleared on every release, together with trg1 above, because they persist
        ' between events: trgN marks which attach mode N snapped, and trdN and trhN mark whether
        ' the second and third pairs were found. Stale values from an earlier drop would otherwise
        ' fill rows of the new form.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried on this piece's own sides: 3 on the g side, 4 on the d side and 2
        ' on the b side. Each one is paired with the number on the touching side of a neighbour
        ' when the calculation form is filled.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1b = 2

        ' First attach mode: build every name triangleA_B with A from 1 to 61 and B in 2, 4, 6.
        ' The goal is a fixed piece whose d side this piece's g side would touch.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each generated name is compared against every control in Panel1, so a name with
                ' no matching control simply produces no hit. One scan therefore walks the panel's
                ' controls 61 x 3 times.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' The Top test drops fixed pieces whose top is not above socle1.Top minus
                        ' one piece height (taken from triangle1_1), so only pieces standing
                        ' higher than that can anchor a first snap.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid(triangle, 9, 12) removes the 8-character prefix "triangle", so
                            ' "triangle12_4" becomes "coul12_4d", the d-side key handed to
                            ' couleur_triangle() through couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' Snap tolerance: the piece must lie within 10 pixels on both axes of
                            ' the slot 30 px right of ctrl at the same Top. Example: ctrl at Left
                            ' 200, Top 100 and a drop at Left 235, Top 95 give 235 - 230 = 5 and
                            ' 95 - 100 = -5, both within ±10, so it snaps.
                            If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And triangle56_1.Left - (ctrl.Left + 30) <= 10 And triangle56_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' On the d side, colour codes 1 to 4 are all accepted; any other
                                ' value counts as a mismatch.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre gets the same key before chiffrage() runs, and
                                    ' chiffred is read right after as the neighbour's number for
                                    ' the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred


                                    ' Snap to the exact slot and disable the piece so it counts as
                                    ' fixed. The exact-coordinate neighbour and overlap tests
                                    ' below depend on these snapped values.
                                    triangle56_1.Top = ctrl.Top
                                    triangle56_1.Left = ctrl.Left + 30
                                    triangle56_1.Enabled = False


                                    ' The scan goes on after a hit, so a later fixed piece that is
                                    ' also within tolerance replaces the stored number and
                                    ' position.
                                    trg1 = 1

                                Else
                                    ' Colour mismatch in the first scan: move the piece back to
                                    ' triangle56_2's coordinates and stop. Enabled is left alone
                                    ' because the piece has not been disabled yet.
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If
                Next

            Next
        Next



        ' Second pair, searched only after a first-mode snap: a fixed piece exactly 30 px to the
        ' right at the same Top, whose g side meets this piece's d side (number 4).
        If trg1 = 1 Then


            '***********************************************************
            ' si le triangle 2-dimes est positionné à gauche 2ème triangle
            '***********************************************************
            For c = 1 To 61
                ' Same name generation as the first scan; only the side suffix and the position
                ' test change.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' There is no socle test here; the exact coordinate match alone picks
                            ' the neighbour.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality with no ±10 tolerance works because the piece was
                                ' just snapped to whole offsets of ctrl. Example: snapped at Left
                                ' 230, Top 100, only a fixed piece at Left 260, Top 100 qualifies.
                                If triangle56_1.Left + 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                    ' The g side accepts only colour codes 3 or 4, a narrower set
                                    ' than the d side's 1 to 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffreg is read after chiffrage() and kept as chiffre3g
                                        ' for the second row of the form.
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        ' A mismatch after the snap also sets Enabled back to
                                        ' True, because the piece was disabled by the snap and
                                        ' would otherwise stay frozen where it is moved back to.
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left
                                        triangle56_1.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Third pair: a fixed piece exactly 53 px lower at the same Left, whose h side meets this
        ' piece's b side (number 2).
        If trg1 = 1 Then

            '***********************************************************
            ' si le triangle 2-dimes est positionné à gauche 3ème triangle
            '***********************************************************
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: after a snap to Top 100, Left 230, only a fixed piece
                                ' at Top 153, Left 230 qualifies.
                                If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then

                                    ' The h side accepts colour codes 2 or 4 only.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' The neighbour's h number is stored in chiffre4h, the
                                        ' value the third row of the form reads in both the first
                                        ' and second modes.
                                        chiffre4h = chiffreh


                                        trh1 = 1

                                    Else
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left
                                        triangle56_1.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        '*************************************************************************************************
        'position de la feuille de calcul
        '*************************************************************************************************

        For h = 1 To 61
            ' Overlap guard: look at fixed controls with odd suffixes 1, 3, 5, the same suffix set
            ' as this piece, and reject the drop if one already sits at the exact same spot. This
            ' runs whether or not the first mode snapped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test keeps the piece from matching itself once the snap has
                            ' disabled it at this spot.
                            If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then


                                ' Enabled is restored because the snap may have disabled the piece
                                ' before it is sent back.
                                triangle56_1.Enabled = True
                                triangle56_1.Top = triangle56_2.Top
                                triangle56_1.Left = triangle56_2.Left
                                triangle56_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A first-mode snap opens a new calculseul form. Each row gets two numbers and a sign, and
        ' rows whose neighbour was not found are blanked further down.
        If trg1 = 1 Then

            Dim frm As New calculseul

            frm.Show()

            ' operation 1 is addition, shown in a fixed order: the neighbour's number first, then
            ' this piece's.
            If operation = 1 Then

                frm.chiffre1.Text = chiffre2d
                frm.chiffre2.Text = chiffre1g
                frm.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d = 5 and chiffre1g =
                ' 3 give 5 - 3, while chiffre2d = 1 gives 3 - 1.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1 or 2
                ' because Rnd returns a value in [0, 1). Example: Rnd = 0.7 gives Int(2.4) = 2,
                ' which puts this piece's number first.
                Randomize()
                mul = Int((2) * Rnd() + 1)

                If mul = 1 Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger number first. Example: chiffre2d = 6 and chiffre1g
                ' = 3 give 6 : 3.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = ":"

            End If


            ' The second row pairs the neighbour's g number chiffre3g with this piece's d number
            ' chiffre1d = 4, ordered the same way as the first row for each operation.
            If trd1 = 1 Then

                If operation = 1 Then

                    frm.chiffre3.Text = chiffre3g
                    frm.chiffre4.Text = chiffre1d
                    frm.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)

                    If mul = 1 Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = ":"

                End If

            End If


            ' The third row pairs chiffre4h with this piece's b number chiffre1b = 2.
            If trh1 = 1 Then

                If operation = 1 Then

                    frm.chiffre5.Text = chiffre4h
                    frm.chiffre6.Text = chiffre1b
                    frm.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)

                    If mul = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both operands and the result, and its result
            ' box is disabled so nothing can be entered.
            If trd1 = 0 Then
                frm.chiffre3.Text = "/"
                frm.chiffre4.Text = "/"
                frm.resultat2.Text = "/"
                frm.resultat2.Enabled = False

            End If


            If trh1 = 0 Then
                frm.chiffre5.Text = "/"
                frm.chiffre6.Text = "/"
                frm.resultat3.Text = "/"
                frm.resultat3.Enabled = False
            End If
            ' With only the first pair present there is nothing to total, so the total box is
            ' blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                frm.total.Text = "/"
                frm.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; labels of blanked rows are left as they are.
            If chiffremultiple = 1 Then

                frm.m1.Text = nombrechiffre & " x"
                frm.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm.m3.Text = nombrechiffre & " x"

                    frm.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    frm.m5.Text = nombrechiffre & " x"
                    frm.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If


        ' Second attach mode, tried only when the first found no snap: the piece goes 30 px left
        ' of a fixed piece, with its d side against that piece's g side.
        If trg1 = 0 Then

            '***********************************************************
            'si le triangle 2-dimes est positionné à droite 1er triangle
            '***********************************************************
            For a = 1 To 61
                ' Same name range as the first mode: A from 1 to 61, B in 2, 4, 6.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same filters as the first mode: the piece must be fixed and stand
                            ' above socle1.Top minus one piece height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same ±10 tolerance, now around ctrl.Left - 30. Example: ctrl at
                                ' Left 200 accepts drops with Left from 160 to 180, then snaps to
                                ' 170.
                                If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And triangle56_1.Left - (ctrl.Left - 30) <= 10 And triangle56_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The neighbour's g side must carry colour code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffreg from chiffrage() becomes chiffre2g, the
                                        ' first-row number in this mode.
                                        chiffre2g = chiffreg


                                        triangle56_1.Top = ctrl.Top
                                        triangle56_1.Left = ctrl.Left - 30
                                        triangle56_1.Enabled = False


                                        trg2 = 1
                                        ' gauche is set to mark this mode's snap; this handler
                                        ' does not read it.
                                        gauche = 1
                                    Else
                                        ' No snap has disabled the piece yet in this mode, so only
                                        ' its position is restored.
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second pair for this mode: a fixed piece exactly 30 px further left whose d side
            ' meets this piece's g side, stored as chiffre3d.
            If trg2 = 1 Then
                '***********************************************************
                'si le triangle 2-dimes est positionné à droite 2ème triangle
                '***********************************************************
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Example: snapped at Left 170, a fixed piece at Left 140 with
                                    ' the same Top qualifies.
                                    If triangle56_1.Left - 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else
                                            ' The snap disabled the piece, so it is re-enabled as
                                            ' well as moved back.
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            triangle56_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            '***********************************************************
            ' si le triangle 2-dimes est positionné à droite 3ème triangle
            '***********************************************************

            If trg2 = 1 Then
                ' Third pair uses the same 53 px-below test as the first mode and fills chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    ' The neighbour must share Left exactly and have its Top 53 px
                                    ' lower.
                                    If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            triangle56_1.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '*************************************************************************************************
            'position de la feuille de calcul
            '*************************************************************************************************

            For h = 1 To 61
                ' Overlap guard for this mode, with the same odd-suffix scan and self-exclusion by
                ' name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                ' Finding an odd-suffixed fixed control at the exact spot undoes
                                ' the snap.
                                If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then


                                    triangle56_1.Enabled = True
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left
                                    triangle56_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is filled as in the first mode but with the sides swapped: chiffre2g
            ' against chiffre1d, chiffre3d against chiffre1g, and chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim frm2 As New calculseul

                frm2.Show()

                If operation = 1 Then

                    frm2.chiffre1.Text = chiffre2g
                    frm2.chiffre2.Text = chiffre1d
                    frm2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example with chiffre1d = 4: chiffre2g = 7 gives 7 - 4, and chiffre2g = 1
                    ' gives 4 - 1.
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)

                    If mul = 1 Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm2.chiffre1.Text = chiffre2g
                        frm2.chiffre2.Text = chiffre1d
                    Else
                        frm2.chiffre1.Text = chiffre1d
                        frm2.chiffre2.Text = chiffre2g
                    End If
                    frm2.signe1.Text = ":"

                End If


                ' The second row compares chiffre3d with this piece's g number 3.
                If trd2 = 1 Then

                    If operation = 1 Then

                        frm2.chiffre3.Text = chiffre3d
                        frm2.chiffre4.Text = chiffre1g
                        frm2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm2.chiffre3.Text = chiffre3d
                            frm2.chiffre4.Text = chiffre1g
                        Else
                            frm2.chiffre3.Text = chiffre1g
                            frm2.chiffre4.Text = chiffre3d
                        End If
                        frm2.signe2.Text = ":"

                    End If

                End If


                ' The third row is identical in shape to the first mode's, since both read
                ' chiffre4h against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then

                        frm2.chiffre5.Text = chiffre4h
                        frm2.chiffre6.Text = chiffre1b
                        frm2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm2.chiffre5.Text = chiffre4h
                            frm2.chiffre6.Text = chiffre1b
                        Else
                            frm2.chiffre5.Text = chiffre1b
                            frm2.chiffre6.Text = chiffre4h
                        End If
                        frm2.signe3.Text = ":"

                    End If

                End If

                ' Blank and lock the rows whose neighbour was not found, as in the first mode.
                If trd2 = 0 Then
                    frm2.chiffre3.Text = "/"
                    frm2.chiffre4.Text = "/"
                    frm2.resultat2.Text = "/"
                    frm2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    frm2.chiffre5.Text = "/"
                    frm2.chiffre6.Text = "/"
                    frm2.resultat3.Text = "/"
                    frm2.resultat3.Enabled = False

                End If
                ' Only the first pair exists, so the total box is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    frm2.total.Text = "/"
                    frm2.total.Enabled = False
                End If
                ' Prefixes are added only to labels of filled rows.
                If chiffremultiple = 1 Then


                    frm2.m1.Text = nombrechiffre & " x"
                    frm2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm2.m3.Text = nombrechiffre & " x"
                        frm2.m4.Text = nombrechiffre & " x"


                    End If

                    If trh2 = 1 Then
                        frm2.m5.Text = nombrechiffre & " x"
                        frm2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If


        '***********************************************************
        'si le triangle 2-dimes est positionné en bas 1er triangle
        '***********************************************************

        If trg1 = 0 And trg2 = 0 Then

            ' Third attach mode, tried only when neither side mode snapped: the piece goes 53 px
            ' above a fixed piece, with its b side against that piece's h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The same socle filter applies here.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' Tolerance around ctrl.Top - 53. Example: ctrl at Top 200, Left
                                ' 300 accepts Top 137 to 157 and Left 290 to 310, then snaps to
                                ' Top 147, Left 300.
                                If triangle56_1.Top - ctrl.Top + 53 <= 10 And triangle56_1.Top - ctrl.Top + 53 >= -10 And triangle56_1.Left - ctrl.Left <= 10 And triangle56_1.Left - ctrl.Left >= -10 Then

                                    ' The h side accepts colour codes 2 or 4 only.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' The snap sets the piece exactly 53 px above ctrl so the
                                        ' side-neighbour tests can use exact equality.
                                        triangle56_1.Top = ctrl.Top - 53
                                        triangle56_1.Left = ctrl.Left
                                        triangle56_1.Enabled = False

                                        ' trg3 is set only when both side modes failed, so at most
                                        ' one of trg1, trg2 and trg3 ends up as 1.
                                        trg3 = 1

                                    Else
                                        ' The piece was not disabled yet, so only its position is
                                        ' restored.
                                        triangle56_1.Top = triangle56_2.Top
                                        triangle56_1.Left = triangle56_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours of the snapped piece: one exactly 30 px to the left (its d side)
            ' and, in the next scan, one exactly 30 px to the right (its g side). Both set trd3.
            If trg3 = 1 Then

                '***********************************************************
                ' si le triangle 2-dimes est positionné en bas 2ème triangle
                '***********************************************************
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' A left neighbour's d side accepts colour codes 1 to 4, as in
                                    ' the other modes.
                                    If triangle56_1.Left - 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            triangle56_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour: a fixed piece exactly 30 px to the right whose g side is
            ' checked for colour code 3 or 4.
            If trg3 = 1 Then
                '***********************************************************
                ' si le triangle 2-dimes est positionné en bas 3ème triangle
                '***********************************************************
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Example: snapped at Left 300, only a fixed piece at Left 330
                                    ' with the same Top qualifies.
                                    If triangle56_1.Left + 30 = ctrl3.Left And triangle56_1.Top = ctrl3.Top Then

                                        ' A mismatch undoes the snap and re-enables the piece,
                                        ' just like the other neighbour checks.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg


                                            ' A right neighbour stores its number in chiffre3g,
                                            ' while the form below reads chiffre3d for the second
                                            ' row.
                                            trd3 = 1

                                        Else
                                            triangle56_1.Top = triangle56_2.Top
                                            triangle56_1.Left = triangle56_2.Left
                                            triangle56_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*************************************************************************************************
            'position de la feuille de calcul
            '*************************************************************************************************

            For h = 1 To 61
                ' Overlap guard for the third mode, identical to the other two.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then


                                    triangle56_1.Enabled = True
                                    triangle56_1.Top = triangle56_2.Top
                                    triangle56_1.Left = triangle56_2.Left
                                    triangle56_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this mode, trh3 keeps the 0 it was given at the start, so the trh3 = 0 block
            ' further down blanks the third row.
            If trg3 = 1 Then


                Dim frm3 As New calculseul

                frm3.Show()

                If operation = 1 Then

                    ' The first row pairs the neighbour's h number chiffre2h with this piece's b
                    ' number chiffre1b = 2.
                    frm3.chiffre1.Text = chiffre2h
                    frm3.chiffre2.Text = chiffre1b
                    frm3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)

                    If mul = 1 Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm3.chiffre1.Text = chiffre2h
                        frm3.chiffre2.Text = chiffre1b
                    Else
                        frm3.chiffre1.Text = chiffre1b
                        frm3.chiffre2.Text = chiffre2h
                    End If
                    frm3.signe1.Text = ":"

                End If

                ' The second row reads chiffre3d against this piece's g number chiffre1g = 3.
                If trd3 = 1 Then

                    If operation = 1 Then

                        frm3.chiffre3.Text = chiffre3d
                        frm3.chiffre4.Text = chiffre1g
                        frm3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm3.chiffre3.Text = chiffre3d
                            frm3.chiffre4.Text = chiffre1g
                        Else
                            frm3.chiffre3.Text = chiffre1g
                            frm3.chiffre4.Text = chiffre3d
                        End If
                        frm3.signe2.Text = ":"

                    End If
                End If


                ' This block runs only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then

                        frm3.chiffre5.Text = chiffre4h
                        frm3.chiffre6.Text = chiffre1b
                        frm3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm3.chiffre5.Text = chiffre4h
                            frm3.chiffre6.Text = chiffre1b
                        Else
                            frm3.chiffre5.Text = chiffre1b
                            frm3.chiffre6.Text = chiffre4h
                        End If
                        frm3.signe3.Text = ":"

                    End If

                End If

                ' Rows without a neighbour are blanked and locked in the same way as in the side
                ' modes.
                If trd3 = 0 Then
                    frm3.chiffre3.Text = "/"
                    frm3.chiffre4.Text = "/"
                    frm3.resultat2.Text = "/"
                    frm3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm3.chiffre5.Text = "/"
                    frm3.chiffre6.Text = "/"
                    frm3.resultat3.Text = "/"
                    frm3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm3.total.Text = "/"
                    frm3.total.Enabled = False
                End If
                ' The operand label prefixes follow the same rule as in the other two modes.
                If chiffremultiple = 1 Then


                    frm3.m1.Text = nombrechiffre & " x"
                    frm3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm3.m3.Text = nombrechiffre & " x"
                        frm3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        frm3.m5.Text = nombrechiffre & " x"
                        frm3.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If
        End If


        ' A snap in any mode adds one to the placed-piece count, which is shown in the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no mode snapped, the piece returns to triangle56_2's coordinates. Enabled is not
        ' touched because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle56_1.Top = triangle56_2.Top
            triangle56_1.Left = triangle56_2.Left

        End If


    End Sub
End Class
