' Handles the mouse release on triangle43_2, a tile dragged over Panel1. A right click swaps it
' for triangle43_3. Any other button tries to snap it next to an already placed tile in one of
' three ways, tried in order: 30 px to the right of that tile, 30 px to its left, or 53 px below
' it. After a snap, the handler looks for up to two more touching tiles, and a colour mismatch or
' an overlap sends the tile back to triangle43_1's position and ends the handler. On success it
' opens a calculseul form holding up to three operand rows and bumps compteurtriangle. Values
' travel through form-level fields: couleur1 feeds couleur_triangle, which leaves couleur, and
' chiffre feeds chiffrage, which leaves chiffred, chiffreg or chiffreb.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub in this handler skips the form creation and the counter update at the end, so
    ''' only a drop that passes every check is counted.
    ''' </summary>
    Private Sub triangle43_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
            Handles triangle43_2.MouseUpEvent
        ' The right button (2) hides this tile and shows triangle43_3 in its place. The snapping
        ' checks below do not run for triangle43_2.
        If e.button = 2 Then
            Me.triangle43_2.Visible = False
            triangle43_3.Visible = True
            ' BringToFront makes the replacement tile draw above neighbouring tiles that share its
            ' position on Panel1.
            triangle43_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle-button release leaves _mouseDown
        ' unchanged but still runs all the snapping checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are reset on every release. trgN means the tile snapped using placement
        ' N (1 = right of a tile, 2 = left of it, 3 = below it). trdN and trhN mean a second or
        ' third adjacent tile was found for that placement. The later branches and the final
        ' counter test read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are triangle43_2's own numbers on its g, d and h sides. Each operand
        ' row pairs one of them with the number read from the touching side of a neighbour.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 3

        ' Builds every name from triangle1_1 to triangle61_5 with an odd suffix (_1, _3, _5) and
        ' scans Panel1.Controls for each one. That is 183 names times the control count. Names
        ' with no matching control are simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = ("triangle" & a & "_" & b)
                ' The loop does not stop at the first match. If two placed tiles both fall within
                ' the tolerance, the later one in scan order wins, and it is measured against the
                ' position the first snap already set.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = 0 selects tiles whose Enabled is False, which is how a placed
                        ' tile is marked, as this handler does after a snap. The height test only
                        ' allows a snap while triangle43_2's Top is more than one tile height
                        ' above socle1.Top.
                        If ctrl.Enabled = 0 And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". Here the key names the placed
                            ' tile's d side, which faces triangle43_2 in this placement.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around (ctrl.Top, ctrl.Left +
                            ' 30). For example, ctrl at Left 200, Top 100 and the tile dropped at
                            ' Left 236, Top 95 gives offsets 6 and -5, so it snaps.
                            If (triangle43_2.Top - ctrl.Top <= 10) And (triangle43_2.Top - ctrl.Top >= -10) And _
                                (triangle43_2.Left - (ctrl.Left + 30) <= 10) And (triangle43_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 on the neighbour's d side accepts this
                                ' placement. Any other value rejects the drop outright instead of
                                ' letting the scan go on.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. The neighbour and overlap
                                    ' checks that follow compare coordinates with =, so they rely
                                    ' on this exact placement.
                                    triangle43_2.Top = ctrl.Top
                                    triangle43_2.Left = ctrl.Left + 30
                                    ' Disabling triangle43_2 marks it as placed. Scans run by
                                    ' other tiles' handlers, which test Enabled = 0, will then
                                    ' treat it as a fixed neighbour.
                                    triangle43_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the tile back to triangle43_1's
                                    ' position. Nothing is counted and no form opens.
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next

        Next
        ' With the tile fixed 30 px right of a placed tile, this looks for another placed tile
        ' exactly 30 px further right at the same Top. There is no tolerance here, because both
        ' positions come from snaps.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' The far tile's g side is the one facing triangle43_2 in this
                                ' layout, so the "g" key is read.
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                If (triangle43_2.Left + 30 = ctrl2.Left) And (triangle43_2.Top = ctrl2.Top) Then
                                    ' The accepted set on this side is couleur 2 or 4, not the 1
                                    ' or 4 used for d sides.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only adds the second operand row. The snap itself
                                        ' is already decided by trg1.
                                        trd1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        ' The rejection restores Enabled to True so the tile can
                                        ' be dragged again after being sent back.
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks for a placed tile exactly 53 px above triangle43_2 at the same Left. Its "b"
        ' key is read, and any couleur from 1 to 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                couleur_triangle()
                                If (triangle43_2.Top - 53 = ctrl3.Top) And (triangle43_2.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        ' chiffre4b is also written by the left-placement branch.
                                        ' Each branch fills it only when its own trh flag is set.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Any other couleur value also sends the tile home and
                                        ' re-enables it, even though the main snap already
                                        ' succeeded.
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs whether or not a snap happened. It scans names with even
        ' suffixes (_2, _4, _6). That set includes triangle43_2 itself, hence the name exclusion.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = ("triangle" & h & "_" & i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' An exact position match with another placed even tile means the spot
                            ' is taken. For example, if triangle44_2 already sits at the snapped
                            ' Left/Top, the drop is undone.
                            If (triangle43_2.Top = ctrl4.Top) And (triangle43_2.Left = ctrl4.Left) And _
                                (ctrl4.Name <> "triangle43_2") Then
                                triangle43_2.Enabled = True
                                triangle43_2.Top = triangle43_1.Top
                                triangle43_2.Left = triangle43_1.Left
                                triangle43_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' From here on, only a right-side snap that passed every check gets here. A new calculseul
        ' form is created for each successful drop.
        If trg1 = 1 Then

            Dim calculseul1 As calculseul
            calculseul1 = New calculseul()
            ' The form is shown before its fields are filled, so the texts appear on an already
            ' visible window. Timer2 and valide are set alongside it for code outside this
            ' handler.
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves
            ' signe1 and the first pair as the new form has them.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d

                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value goes first. With chiffre2d = 7 and chiffre1g =
                ' 3 the row reads 7 - 3, and with chiffre2d = 2 it reads 3 - 2. Equal values take
                ' the Else order.
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d

                    calculseul1.chiffre2.Text = chiffre1g


                Else

                    calculseul1.chiffre1.Text = chiffre1g

                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' = 0.73 gives 2.46, then 2, which puts chiffre1g first. Multiplication order is
                ' random.
                Randomize()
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
            ' The second row pairs the right-hand neighbour's g value with this tile's fixed d
            ' value, using the same ordering rules as the first row.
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
            ' The third row pairs the upper neighbour's b value with this tile's fixed h value.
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
            ' A missing neighbour blanks its row with "/" and disables its result box, so the form
            ' asks only for the rows that exist.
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
            ' The total is disabled only when both extra rows are absent, because then a single
            ' row leaves nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"

                calculseul1.total.Enabled = False

            End If
            ' With chiffremultiple = 1, each active operand gets a prefix label built from
            ' nombrechiffre. For example, nombrechiffre = 5 gives "5 x". Blanked rows get no
            ' label.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " " & "x"

                calculseul1.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then

                    calculseul1.m3.Text = nombrechiffre & " " & "x"

                    calculseul1.m4.Text = nombrechiffre & " " & "x"

                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " " & "x"

                    calculseul1.m6.Text = nombrechiffre & " " & "x"

                End If
            End If
        End If
        ' This runs only when no right-side snap happened. It tries to place triangle43_2 30 px to
        ' the left of a placed tile, with the same ±10 px window and height limit.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                ' In this placement the placed tile's g side faces triangle43_2,
                                ' so couleur 2 or 4 is required.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The target is (ctrl.Top, ctrl.Left - 30). For example, ctrl at
                                ' Left 200 gives a target of Left 170, and a drop anywhere from
                                ' Left 160 to 180 snaps.
                                If (triangle43_2.Top - ctrl.Top <= 10) And (triangle43_2.Top - ctrl.Top >= -10) And _
                                    (triangle43_2.Left - (ctrl.Left - 30) <= 10) And (triangle43_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_2.Top = ctrl.Top
                                        triangle43_2.Left = ctrl.Left - 30
                                        triangle43_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' This looks for a tile exactly 30 px further left. Its d side faces triangle43_2, so
            ' couleur 1 or 4 is required.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If (triangle43_2.Left - 30 = ctrl2.Left) And (triangle43_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            ' chiffre3d is shared with the below placement, which
                                            ' also stores a left neighbour's d value in it.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same upper-neighbour test as in the right-side placement, filling
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                    couleur_triangle()
                                    If (triangle43_2.Top - 53 = ctrl3.Top) And (triangle43_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated for the left-side position. When trg2 is 0 it checks
            ' the drop position again.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If (triangle43_2.Top = ctrl4.Top) And (triangle43_2.Left = ctrl4.Left) And _
                                (ctrl4.Name <> "triangle43_2") Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Only a successful left-side snap reaches here. The rows are mirrored: this tile's d
            ' value pairs with the placed tile's g value.
            If trg2 = 1 Then

                Dim calculseul2 As calculseul
                calculseul2 = New calculseul()
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                ' The first row is chiffre2g with chiffre1d, ordered by the same per-operation
                ' rules as the right-side form.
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

                ' The second row pairs the further-left tile's d value with this tile's fixed g
                ' value.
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

                ' The third row pairs the upper tile's b value with this tile's h value, exactly
                ' as in the right-side form.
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
                ' Blank rows and the total are handled the same way as in the right-side form,
                ' keyed on trd2 and trh2.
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
                ' The multiplier labels follow the same rule, again only for rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " " & "x"

                    calculseul2.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " " & "x"

                        calculseul2.m4.Text = nombrechiffre & " " & "x"

                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " " & "x"

                        calculseul2.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If
        ' Last attempt: neither side snap happened. This tries to place triangle43_2 53 px below a
        ' placed tile, sharing its Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed tile's b side faces triangle43_2 here. Any couleur
                                ' from 1 to 4 accepts the snap.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "b")
                                couleur_triangle()
                                ' The target is (ctrl.Top + 53, ctrl.Left). For example, ctrl at
                                ' Top 100 gives a target Top of 153, and drops between Top 143 and
                                ' 163 within ±10 px of Left snap.
                                If (triangle43_2.Top - ctrl.Top - 53 <= 10) And (triangle43_2.Top - ctrl.Top - 53 >= -10) And _
                                (triangle43_2.Left - ctrl.Left <= 10) And (triangle43_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle43_2.Top = ctrl.Top + 53
                                        triangle43_2.Left = ctrl.Left
                                        triangle43_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Once below, a tile exactly 30 px to the left counts as a second neighbour through
            ' its d side (couleur 1 or 4).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If (triangle43_2.Left - 30 = ctrl2.Left) And (triangle43_2.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A tile exactly 30 px to the right counts as a third neighbour through its g side
            ' (couleur 2 or 4). Its value goes into chiffre4g, not chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If (triangle43_2.Left + 30 = ctrl3.Left) And (triangle43_2.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This runs the overlap test once more for the below position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If (triangle43_2.Top = ctrl4.Top) And (triangle43_2.Left = ctrl4.Left) And (ctrl4.Name <> _
                                    "triangle43_2") Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Only a successful below snap reaches here. The first row pairs the upper tile's b
            ' value with this tile's fixed h value.
            If trg3 = 1 Then


                Dim calculseul3 As calculseul
                calculseul3 = New calculseul()
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The same operation rules apply: larger first for "-" and ":", and a random order
                ' for "x".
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
                ' The second row pairs the left neighbour's d value with this tile's g value.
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
                ' The third row pairs the right neighbour's g value with this tile's d value.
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
                ' Blank rows and the total follow the same rules, keyed on trd3 and trh3.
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
                ' The multiplier labels are written for the first row and for each extra row that
                ' was found.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " " & "x"

                    calculseul3.m2.Text = nombrechiffre & " " & "x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " " & "x"

                        calculseul3.m4.Text = nombrechiffre & " " & "x"

                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " " & "x"

                        calculseul3.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If

        ' A drop that reached no tile at all goes back to triangle43_1's position. Enabled is not
        ' touched on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle43_2.Top = triangle43_1.Top
            triangle43_2.Left = triangle43_1.Left

        End If
        ' Exactly one trg flag can be 1 here, so each successful drop adds one to
        ' compteurtriangle, which is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
