' Handles the release of a draggable triangle piece on the puzzle panel. It tries to snap the
' piece beside or above a piece already placed, checks that the touching edges carry acceptable
' colour codes, and opens a calculseul form whose arithmetic rows pair each touching edge's number
' with this piece's own edge number. Three placements are tried in a fixed order (right of a
' placed piece, left of it, then above it), and each later one runs only when no earlier one
' snapped. The handler and the couleur_triangle and chiffrage routines share form-level fields:
' the handler writes couleur1 or chiffre, calls the routine, then reads couleur or one of
' chiffreg, chiffred, chiffreh. Any failed check sends the piece back to triangle49_2's position
' and leaves the handler.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Any button other than the right one runs the whole placement sequence below. A middle or
    ''' other release skips the drag-flag reset but still runs every snap and colour check.
    ''' </summary>
    Private Sub triangle49_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_3.MouseUpEvent

        ' Each placement path has its own form. At most one of the three is created per release,
        ' because each later path runs only when the earlier ones did not snap. They are locals,
        ' so the handler keeps no reference to the form once it returns.
        Dim calc1 As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' Right button swaps this piece for triangle49_4. The placement checks below do not run
        ' after a right release.
        If e.button = 2 Then
            Me.triangle49_3.Visible = False
            Me.triangle49_4.Visible = True
            Me.triangle49_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears the drag flag. Other non-right buttons fall through to
            ' the checks with the flag unchanged.
            _mouseDown = False
        End If

        ' The flags are cleared on every release so a previous drop cannot add rows to this one.
        ' trg1, trg2 and trg3 mark a snap on paths one, two and three. The trd flags mark a paired
        ' side neighbour and the trh flags a paired neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers are left 8, right 2 and bottom 1. They are written into
        ' shared fields before any pairing, because every arithmetic row below reads its second
        ' operand from these fields.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 1


        ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes only. Each name
        ' is compared against every control in Panel1, so one pass does about 183 times the
        ' control count in name comparisons. A name with no matching control simply contributes
        ' nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give the name "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled piece counts as placed, since this handler disables a piece
                        ' when it snaps. The Top test keeps only placed pieces whose top lies more
                        ' than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle":
                            ' "triangle12_4" yields "12_4", giving "coul12_4d". The length of 12
                            ' exceeds any suffix here, so the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and the colour test below
                            ' reads couleur right after it. Changing the order would test the
                            ' previous edge's colour.
                            Call couleur_triangle()

                            ' This is a ±10 pixel window around the spot 30 px to the right of the
                            ' placed piece, at the same Top. Example: ctrl at Left 200, Top 100
                            ' and this piece at Left 236, Top 95 give differences 6 and -5, so the
                            ' piece snaps to Left 230, Top 100.
                            If (triangle49_3.Top - ctrl.Top) <= 10 And (triangle49_3.Top - ctrl.Top) >= -10 And (triangle49_3.Left - (ctrl.Left + 30)) <= 10 And (triangle49_3.Left - (ctrl.Left + 30)) >= -10 Then

                                ' On this edge only colour codes 1 or 4 are accepted. Any other
                                ' code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()

                                    ' The result is copied into chiffre2d immediately, before a
                                    ' later chiffrage call overwrites the shared chiffred.
                                    chiffre2d = chiffred
                                    triangle49_3.Top = ctrl.Top
                                    triangle49_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so the disabled-piece
                                    ' scans in this handler treat it as part of the board from now
                                    ' on.
                                    triangle49_3.Enabled = False
                                    ' The scan keeps running after a match. A later piece that
                                    ' also falls inside the window would snap the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1

                                Else
                                    ' A wrong colour puts the piece back on triangle49_2's
                                    ' position and ends the drop. No form opens and the counter is
                                    ' unchanged.
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next ctrl
            Next b
        Next a


        ' The piece now sits on exact snapped coordinates, so the neighbour tests below use exact
        ' equality instead of a tolerance window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's "g" edge is the one that can touch this piece's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The neighbour must sit exactly 30 px to the right at the same
                                ' Top. For example, the piece at Left 230 matches a placed piece
                                ' at Left 260.
                                If (triangle49_3.Left + 30 = ctrl2.Left) And (triangle49_3.Top = ctrl2.Top) Then

                                    ' Any code from 1 to 4 is accepted on this edge. Any other
                                    ' value undoes the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        ' chiffre3g is later paired with this piece's right
                                        ' number, chiffre1d (2).
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection happens after the snap, so Enabled is
                                        ' restored. Otherwise the returned piece would still count
                                        ' as placed in the scans.
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl2
                Next d
            Next c

        End If


        ' This looks for a placed piece exactly 53 px below at the same Left, using its "h" edge.
        ' Only codes 3 or 4 are accepted there.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                If (triangle49_3.Top + 53 = ctrl3.Top) And (triangle49_3.Left = ctrl3.Left) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is later paired with this piece's bottom
                                        ' number, chiffre1b (1).
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f
        End If


        ' This guard scans only odd-suffix names (1, 3, 5). triangle49_3 itself has an odd suffix,
        ' so the name test below excludes it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Another placed piece with exactly the same Top and Left means the
                            ' spot is already taken.
                            If (triangle49_3.Top = ctrl4.Top) And (triangle49_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle49_3" Then

                                ' An occupied spot undoes the drop before any form opens or the
                                ' counter changes, including after a successful snap and colour
                                ' check.
                                triangle49_3.Enabled = True
                                triangle49_3.Top = triangle49_2.Top
                                triangle49_3.Left = triangle49_2.Left
                                triangle49_3.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next ctrl4

            Next i
        Next h

        ' The form is filled only after the snap, colour and overlap checks have all passed for
        ' path one.
        If trg1 = 1 Then
            calc1 = New calculseul
            calc1.Show()
            ' Timer2 is started and valide is set to "1" each time a calculation form opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the operator: 1 plus, 2 minus, 3 times, 4 divide. Any other value
            ' leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                ' Example with operation 1: chiffre2d = 5 shows "5 + 8", the neighbour's number
                ' first.
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Whichever operand compares greater goes first. Example: chiffre2d = 3 against 8
                ' shows "8 - 3".
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int then gives 1
                ' or 2, which picks the operand order at random.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"

            End If

            ' The second row exists only when a right-side neighbour was paired. It pairs that
            ' neighbour's "g" number with this piece's right number 2.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"

                End If

            End If


            ' The third row pairs the "h" number of the piece below with this piece's bottom
            ' number 1.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If

                    calc1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If

                    calc1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = ":"

                End If

            End If

            ' Rows without a paired neighbour show "/" and disable their result box, so only
            ' filled rows can be answered.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If

            ' With only the first row present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of filled rows get a prefix. Example:
            ' nombrechiffre = 3 shows "3 x".
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' Path two runs only when path one did not snap. It tries to place the piece 30 px to the
        ' left of a placed piece.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed piece's "g" edge is the one facing this piece's right
                                ' side. Its number is paired with this piece's right number 2.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' This is a ±10 pixel window centred 30 px left of the placed
                                ' piece. Example: ctrl at Left 200 accepts Left values from 160 to
                                ' 180 and snaps the piece to 170.
                                If (triangle49_3.Top - ctrl.Top) <= 10 And (triangle49_3.Top - ctrl.Top) >= -10 And (triangle49_3.Left - (ctrl.Left - 30)) <= 10 And (triangle49_3.Left - (ctrl.Left - 30)) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre2g = chiffreg
                                        triangle49_3.Top = ctrl.Top
                                        triangle49_3.Left = ctrl.Left - 30
                                        triangle49_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path.
                                        gauche = 1

                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl
                Next b
            Next a

            ' Once snapped, this looks for a placed piece exactly 30 px to the left. Only its "d"
            ' edge with code 1 or 4 is accepted, and its number is later paired with this piece's
            ' left number 8.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (triangle49_3.Left - 30 = ctrl2.Left) And (triangle49_3.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2
                    Next d
                Next c

            End If


            ' This is the same below-neighbour check as path one, 53 px down on the "h" edge with
            ' codes 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If (triangle49_3.Top + 53 = ctrl3.Top) And (triangle49_3.Left = ctrl3.Left) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3
                    Next g
                Next f
            End If


            ' This occupied-spot guard is identical to path one's and runs whether or not path two
            ' snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle49_3.Top = ctrl4.Top) And (triangle49_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle49_3" Then

                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i
            Next h


            ' In calc2 the first row pairs the neighbour's "g" number (chiffre2g) with this
            ' piece's right number 2.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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


                ' The second row pairs the left neighbour's chiffre3d with this piece's left
                ' number 8, using the same operator rules as the first row.
                If trd2 = 1 Then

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
                        mul = Int((2 * Rnd()) + 1)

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


                ' The third row pairs chiffre4h from the piece below with the bottom number 1.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If

                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If

                ' Rows without a paired neighbour show "/" and disable their result box, the same
                ' as on path one.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' Labels get the nombrechiffre prefix only on the rows that were filled.
                If chiffremultiple = 1 Then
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


        ' Path three runs only when neither side placement snapped. It tries to set the piece 53
        ' px above a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed piece's "h" edge faces this piece's bottom. Its
                                ' number is paired with this piece's bottom number 1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Adding 53 centres the window on a spot 53 px above the placed
                                ' piece. Example: ctrl at Top 300 and the piece at Top 250 give
                                ' -50 + 53 = 3, inside ±10, so the piece snaps to Top 247.
                                If (triangle49_3.Top - ctrl.Top) + 53 <= 10 And (triangle49_3.Top - ctrl.Top) + 53 >= -10 And (triangle49_3.Left - ctrl.Left) <= 10 And (triangle49_3.Left - ctrl.Left) >= -10 Then

                                    ' Only codes 3 or 4 are accepted on this edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()

                                        chiffre2h = chiffreh
                                        triangle49_3.Top = ctrl.Top - 53
                                        triangle49_3.Left = ctrl.Left
                                        triangle49_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl
                Next b
            Next a

            ' This looks for a placed piece exactly 30 px to the left on its "d" edge, accepting
            ' codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (triangle49_3.Left - 30 = ctrl2.Left) And (triangle49_3.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If


            ' This looks for a placed piece exactly 30 px to the right on its "g" edge, accepting
            ' codes 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle49_3.Left + 30 = ctrl3.Left) And (triangle49_3.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3
                    Next g
                Next f

            End If

            ' This occupied-spot guard is the same as on the other two paths.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle49_3.Top = ctrl4.Top) And (triangle49_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle49_3" Then
                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i
            Next h

            ' In calc3 the first row pairs the "h" number of the piece below (chiffre2h) with this
            ' piece's bottom number 1.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"

                End If

                ' The second row uses chiffre3d with this piece's left number 8, under the same
                ' operator rules.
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
                        mul = Int((2 * Rnd()) + 1)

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

                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If

                        calc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If

                End If

                ' Rows without a paired neighbour are greyed out with "/", as on the other paths.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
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

        ' At most one of the three paths can snap per release, so the counter grows by at most one
        ' for each successful drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The count is written straight into the label's Text, relying on implicit conversion
            ' to a string.
            compteur.Text = compteurtriangle
        End If

        ' When no path snapped, the piece returns to triangle49_2's position. Rejections earlier
        ' in the handler do the same before exiting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_3.Top = triangle49_2.Top
            triangle49_3.Left = triangle49_2.Left
        End If


    End Sub

End Class
