' Handles the release of the draggable tile triangle44_6 on the seul form: either it swaps the
' tile for triangle44_1, or it tries to snap the tile next to a tile already placed in Panel1 and
' then opens a calculseul exercise built from the edge values that touch. Each placement stage
' scans the controls named triangleN_M. It accepts a snap only if couleur holds an allowed code
' after couleur_triangle runs, and it reads the touching edge values through chiffrage. The
' handler shares form-level fields with those helpers: couleur1 and chiffre are set before each
' call, and couleur and chiffred/chiffreg/chiffreb are read after it. The trX flags and chiffreN
' values carry each stage's findings forward to the exercise window and the drop counter. A
' rejected colour code, or a clash with another placed tile, sends the tile back to triangle44_1's
' position and ends the handler early.
Imports System.Media
Imports System.Runtime.InteropServices
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle44_6. The right button swaps it for triangle44_1, and the left
    ''' button ends the drag. After a left release the tile is then tried against the board in a
    ''' fixed order: first to the right of a placed tile, then to its left, then below it. Only the
    ''' first of these that snaps is used, so at most one exercise window opens per drop.
    ''' </summary>
    Private Sub triangle44_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_6.MouseUpEvent
        ' The right button hides this tile and brings triangle44_1 to the front. The placement
        ' checks below do not run.
        If e.button = 2 Then
            triangle44_6.Visible = False
            triangle44_1.Visible = True
            triangle44_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button value besides 2 still falls through to
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every drop. trg1, trg2 and trg3 record which placement
        ' stage snapped. The trd and trh flags record which extra neighbours that stage found, and
        ' they decide which exercise rows get filled. Stale values from an earlier drop would
        ' otherwise trigger later stages or rows wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the constant values for this tile's own sides: 2 for the left side, 6 for the
        ' right side and 3 for the vertical pairing. Every exercise row pairs one neighbour's edge
        ' value with one of these three.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 3
        ' Candidate names run from triangle1_1 to triangle61_5 with odd suffixes only, which gives
        ' 61 × 3 = 183 names. Each name is matched by walking all of Panel1.Controls.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a tile already on the board. The second
                        ' test accepts the drop only if the tile's top is above socle1 by more
                        ' than one tile height (triangle1_1.Height). A drop lower than that never
                        ' snaps in this stage.
                        If ctrl.Enabled = False And triangle44_6.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 removes the 8-character prefix "triangle". For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". The length 12 is longer than any suffix built here, so
                            ' the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because the colour test below
                            ' reads couleur right after it. Every stage repeats this set-then-call
                            ' pairing.
                            couleur_triangle()

                            ' The snap target is 30 px to the right of the placed tile at the same
                            ' top, with ±10 px allowed on each axis. Example: ctrl at Left 100,
                            ' Top 200 and the tile dropped at Left 137, Top 195 give offsets 7 and
                            ' −5, so the tile snaps to Left 130, Top 200.
                            If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And triangle44_6.Left - (ctrl.Left + 30) <= 10 And triangle44_6.Left - (ctrl.Left + 30) >= -10 Then


                                ' A placed tile's right ('d') side accepts colour codes 1 to 4.
                                ' Any other code rejects the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the same 'd' name and leaves its result in
                                    ' chiffred. The result is stored in chiffre2d right away
                                    ' because the neighbour checks below call chiffrage again with
                                    ' other names.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The tile is moved to the exact offset so that the later
                                    ' neighbour and overlap checks can use strict equality.
                                    ' Disabling it marks it as placed.
                                    triangle44_6.Top = ctrl.Top
                                    triangle44_6.Left = ctrl.Left + 30
                                    triangle44_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile goes back to triangle44_1's position, and Exit Sub
                                    ' skips the exercise and the counter.
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This neighbour check runs only after a snap. Exact pixel equality works here because the
        ' tile now sits on an exact 30 px / 53 px grid offset.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This looks for a placed tile exactly 30 px to the right on the
                                ' same row. Its left ('g') side touches this tile's right side, so
                                ' couleur1 and chiffre use the 'g' suffix.
                                If triangle44_6.Left + 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then


                                    ' A left ('g') side accepts only codes 1 or 4, which is
                                    ' stricter than the right side.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Rolling back here must re-enable the tile because the
                                        ' snap disabled it. trg1 stays 1, but Exit Sub prevents
                                        ' any window or count for this drop.
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a placed tile exactly 53 px higher at the same Left and reads that tile's
        ' 'b' side. The result goes to chiffre4b and trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then


                                    ' A 'b' side accepts only codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        triangle44_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap scan covers the even-suffix names (_2, _4, _6). It runs even when stage 1
        ' did not snap, and a hit then also stops stages 2 and 3. triangle44_6 is itself an
        ' even-suffix name and is disabled after a snap, so without the name exclusion the tile
        ' would always clash with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle44_6.Top = ctrl4.Top And
                                triangle44_6.Left = ctrl4.Left And
                                Not ctrl4.Name = "triangle44_6" Then

                                ' When another placed tile already occupies the exact spot, the
                                ' drop is undone: the tile is re-enabled and returned to
                                ' triangle44_1's position.
                                triangle44_6.Enabled = True
                                triangle44_6.Top = triangle44_1.Top
                                triangle44_6.Left = triangle44_1.Left
                                triangle44_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise window opens only for a stage-1 snap that got through every rejection and
        ' overlap exit above.
        If trg1 = 1 Then


            ' A new calculseul window is created for each accepted drop. Timer2 starts and valide
            ' shows "1" at the same moment the window is shown.
            Dim moncalcul2 As New calculseul

            moncalcul2.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' Row 1 of a right-side snap pairs the placed tile's right value (chiffre2d) with this
            ' tile's left value chiffre1g (2).
            If operation = 1 Then

                moncalcul2.chiffre1.Text = chiffre2d
                moncalcul2.chiffre2.Text = chiffre1g
                moncalcul2.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' For subtraction the larger operand goes first. Example: chiffre2d = 5 gives "5 -
                ' 2", and chiffre2d = 1 gives "2 - 1". When the two are equal, the else branch
                ' runs, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    moncalcul2.chiffre1.Text = chiffre2d
                    moncalcul2.chiffre2.Text = chiffre1g
                Else
                    moncalcul2.chiffre1.Text = chiffre1g
                    moncalcul2.chiffre2.Text = chiffre2d
                End If
                moncalcul2.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. This randomly picks which factor is shown first.
                ' Randomize reseeds the generator before each draw.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    moncalcul2.chiffre1.Text = chiffre2d
                    moncalcul2.chiffre2.Text = chiffre1g
                Else
                    moncalcul2.chiffre1.Text = chiffre1g
                    moncalcul2.chiffre2.Text = chiffre2d
                End If
                moncalcul2.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also puts the larger value first. Example: chiffre2d = 6 shows "6 : 2".
                If chiffre2d > chiffre1g Then
                    moncalcul2.chiffre1.Text = chiffre2d
                    moncalcul2.chiffre2.Text = chiffre1g
                Else
                    moncalcul2.chiffre1.Text = chiffre1g
                    moncalcul2.chiffre2.Text = chiffre2d
                End If
                moncalcul2.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left value chiffre3g with this tile's right value chiffre1d (6).
            If trd1 = 1 Then

                If operation = 1 Then
                    moncalcul2.chiffre3.Text = chiffre3g
                    moncalcul2.chiffre4.Text = chiffre1d
                    moncalcul2.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        moncalcul2.chiffre3.Text = chiffre3g
                        moncalcul2.chiffre4.Text = chiffre1d
                    Else
                        moncalcul2.chiffre3.Text = chiffre1d
                        moncalcul2.chiffre4.Text = chiffre3g
                    End If
                    moncalcul2.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        moncalcul2.chiffre3.Text = chiffre3g
                        moncalcul2.chiffre4.Text = chiffre1d
                    Else
                        moncalcul2.chiffre3.Text = chiffre1d
                        moncalcul2.chiffre4.Text = chiffre3g
                    End If
                    moncalcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        moncalcul2.chiffre3.Text = chiffre3g
                        moncalcul2.chiffre4.Text = chiffre1d
                    Else
                        moncalcul2.chiffre3.Text = chiffre1d
                        moncalcul2.chiffre4.Text = chiffre3g
                    End If
                    moncalcul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the tile 53 px above was found. It pairs that tile's 'b'
            ' value chiffre4b with chiffre1h (3).
            If trh1 = 1 Then

                If operation = 1 Then
                    moncalcul2.chiffre5.Text = chiffre4b
                    moncalcul2.chiffre6.Text = chiffre1h
                    moncalcul2.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then
                        moncalcul2.chiffre5.Text = chiffre4b
                        moncalcul2.chiffre6.Text = chiffre1h
                    Else
                        moncalcul2.chiffre5.Text = chiffre1h
                        moncalcul2.chiffre6.Text = chiffre4b
                    End If
                    moncalcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        moncalcul2.chiffre5.Text = chiffre4b
                        moncalcul2.chiffre6.Text = chiffre1h
                    Else
                        moncalcul2.chiffre5.Text = chiffre1h
                        moncalcul2.chiffre6.Text = chiffre4b
                    End If
                    moncalcul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        moncalcul2.chiffre5.Text = chiffre4b
                        moncalcul2.chiffre6.Text = chiffre1h
                    Else
                        moncalcul2.chiffre5.Text = chiffre1h
                        moncalcul2.chiffre6.Text = chiffre4b
                    End If
                    moncalcul2.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" in both operands and in the result, and the result
            ' box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                moncalcul2.chiffre3.Text = "/"
                moncalcul2.chiffre4.Text = "/"
                moncalcul2.resultat2.Text = "/"
                moncalcul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                moncalcul2.chiffre5.Text = "/"
                moncalcul2.chiffre6.Text = "/"
                moncalcul2.resultat3.Text = "/"
                moncalcul2.resultat3.Enabled = False
            End If

            ' When only row 1 is in use, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                moncalcul2.total.Text = "/"
                moncalcul2.total.Enabled = False
            End If

            ' In chiffremultiple mode, each operand label of a used row gets the prefix
            ' nombrechiffre followed by " x". Labels of unused rows are left untouched.
            If chiffremultiple = 1 Then
                moncalcul2.m1.Text = nombrechiffre & " x"
                moncalcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    moncalcul2.m3.Text = nombrechiffre & " x"
                    moncalcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    moncalcul2.m5.Text = nombrechiffre & " x"
                    moncalcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Stage 2 runs only when stage 1 did not snap. The tile is still at its raw drop position
        ' at this point, so the ±10 px tolerance applies again.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            ' This uses the same rule as stage 1: the other tile must already be
                            ' placed, and the drop must be higher than socle1 minus one tile
                            ' height.
                            If ctrl.Enabled = False And triangle44_6.Top < (socle1.Top - triangle1_1.Height) Then


                                ' The 'g' suffix is used because the tile will sit to the left of
                                ' ctrl, touching ctrl's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target is 30 px to the left of ctrl. Example: ctrl at Left
                                ' 100 means the tile's Left must be between 60 and 80, and it then
                                ' snaps to 70.
                                If triangle44_6.Top - ctrl.Top <= 10 And triangle44_6.Top - ctrl.Top >= -10 And triangle44_6.Left - (ctrl.Left - 30) <= 10 And triangle44_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Because ctrl's left side is involved, only codes 1 or 4 are
                                    ' accepted, as in the stage-1 right-neighbour check.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle44_6.Top = ctrl.Top
                                        triangle44_6.Left = ctrl.Left - 30
                                        triangle44_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, the extra neighbour is a placed tile exactly 30 px further left.
            ' Its right ('d') side touches this tile, so codes 1 to 4 are accepted and the value
            ' goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The vertical check is the same as in stage 1: a tile 53 px higher at the same Left,
            ' whose 'b' value overwrites chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle44_6.Top - 53 = ctrl3.Top And triangle44_6.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap scan runs inside the trg1 = 0 block whether or not stage 2 snapped. A
            ' hit ends the handler before stage 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_6" Then

                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise window for a left snap uses the same row layout as stage 1, but with
            ' the sides mirrored.
            If trg2 = 1 Then


                Dim moncalcul3 As New calculseul

                moncalcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                ' Row 1 pairs ctrl's left value chiffre2g with this tile's right value chiffre1d
                ' (6). For subtraction, chiffre2g = 9 gives "9 - 6" and chiffre2g = 3 gives "6 -
                ' 3".
                If operation = 1 Then
                    moncalcul3.chiffre1.Text = chiffre2g
                    moncalcul3.chiffre2.Text = chiffre1d
                    moncalcul3.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2g > chiffre1d Then
                        moncalcul3.chiffre1.Text = chiffre2g
                        moncalcul3.chiffre2.Text = chiffre1d
                    Else
                        moncalcul3.chiffre1.Text = chiffre1d
                        moncalcul3.chiffre2.Text = chiffre2g
                    End If
                    moncalcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        moncalcul3.chiffre1.Text = chiffre2g
                        moncalcul3.chiffre2.Text = chiffre1d
                    Else
                        moncalcul3.chiffre1.Text = chiffre1d
                        moncalcul3.chiffre2.Text = chiffre2g
                    End If
                    moncalcul3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        moncalcul3.chiffre1.Text = chiffre2g
                        moncalcul3.chiffre2.Text = chiffre1d
                    Else
                        moncalcul3.chiffre1.Text = chiffre1d
                        moncalcul3.chiffre2.Text = chiffre2g
                    End If
                    moncalcul3.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right value chiffre3d with this tile's left
                ' value chiffre1g (2).
                If trd2 = 1 Then

                    If operation = 1 Then
                        moncalcul3.chiffre3.Text = chiffre3d
                        moncalcul3.chiffre4.Text = chiffre1g
                        moncalcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            moncalcul3.chiffre3.Text = chiffre3d
                            moncalcul3.chiffre4.Text = chiffre1g
                        Else
                            moncalcul3.chiffre3.Text = chiffre1g
                            moncalcul3.chiffre4.Text = chiffre3d
                        End If
                        moncalcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            moncalcul3.chiffre3.Text = chiffre3d
                            moncalcul3.chiffre4.Text = chiffre1g
                        Else
                            moncalcul3.chiffre3.Text = chiffre1g
                            moncalcul3.chiffre4.Text = chiffre3d
                        End If
                        moncalcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            moncalcul3.chiffre3.Text = chiffre3d
                            moncalcul3.chiffre4.Text = chiffre1g
                        Else
                            moncalcul3.chiffre3.Text = chiffre1g
                            moncalcul3.chiffre4.Text = chiffre3d
                        End If
                        moncalcul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the 'b' value of the tile above (chiffre4b) with chiffre1h (3), just
                ' as in stage 1.
                If trh2 = 1 Then

                    If operation = 1 Then
                        moncalcul3.chiffre5.Text = chiffre4b
                        moncalcul3.chiffre6.Text = chiffre1h
                        moncalcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4b > chiffre1h Then
                            moncalcul3.chiffre5.Text = chiffre4b
                            moncalcul3.chiffre6.Text = chiffre1h
                        Else
                            moncalcul3.chiffre5.Text = chiffre1h
                            moncalcul3.chiffre6.Text = chiffre4b
                        End If
                        moncalcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            moncalcul3.chiffre5.Text = chiffre4b
                            moncalcul3.chiffre6.Text = chiffre1h
                        Else
                            moncalcul3.chiffre5.Text = chiffre1h
                            moncalcul3.chiffre6.Text = chiffre4b
                        End If
                        moncalcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then
                            moncalcul3.chiffre5.Text = chiffre4b
                            moncalcul3.chiffre6.Text = chiffre1h
                        Else
                            moncalcul3.chiffre5.Text = chiffre1h
                            moncalcul3.chiffre6.Text = chiffre4b
                        End If
                        moncalcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked and locked the same way as in stage 1.
                If trd2 = 0 Then
                    moncalcul3.chiffre3.Text = "/"
                    moncalcul3.chiffre4.Text = "/"
                    moncalcul3.resultat2.Text = "/"
                    moncalcul3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    moncalcul3.chiffre5.Text = "/"
                    moncalcul3.chiffre6.Text = "/"
                    moncalcul3.resultat3.Text = "/"
                    moncalcul3.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    moncalcul3.total.Text = "/"
                    moncalcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    moncalcul3.m1.Text = nombrechiffre & " x"
                    moncalcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        moncalcul3.m3.Text = nombrechiffre & " x"
                        moncalcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        moncalcul3.m5.Text = nombrechiffre & " x"
                        moncalcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Stage 3 runs only when neither side snap happened, and it tries to put the tile directly
        ' under a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            ' The 'b' suffix is used because this tile's top will touch ctrl's
                            ' lower side.
                            If ctrl.Enabled = False And triangle44_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target is 53 px below ctrl at the same Left, with ±10 px
                                ' allowed. Example: ctrl at Top 200 accepts a drop Top between 243
                                ' and 263 and snaps it to 253.
                                If triangle44_6.Top - ctrl.Top - 53 <= 10 And triangle44_6.Top - ctrl.Top - 53 >= -10 And triangle44_6.Left - ctrl.Left <= 10 And triangle44_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle44_6.Top = ctrl.Top + 53
                                        triangle44_6.Left = ctrl.Left
                                        triangle44_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle44_6.Top = triangle44_1.Top
                                        triangle44_6.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a vertical snap, a placed tile exactly 30 px to the left is checked. Its right
            ' ('d') side accepts codes 1 to 4, and its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_6.Left - 30 = ctrl2.Left And triangle44_6.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed tile exactly 30 px to the right is checked next. Its left ('g') side
            ' accepts only codes 1 or 4. In this stage trh3 marks this right-hand neighbour, not a
            ' vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle44_6.Left + 30 = ctrl3.Left And triangle44_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            triangle44_6.Top = triangle44_1.Top
                                            triangle44_6.Left = triangle44_1.Left
                                            triangle44_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A final overlap scan runs for stage 3, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_6.Top = ctrl4.Top And triangle44_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_6" Then

                                    triangle44_6.Enabled = True
                                    triangle44_6.Top = triangle44_1.Top
                                    triangle44_6.Left = triangle44_1.Left
                                    triangle44_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise window for a vertical snap is built here.
            If trg3 = 1 Then


                Dim moncalcul4 As New calculseul

                moncalcul4.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                ' Row 1 pairs the upper tile's 'b' value chiffre2b with chiffre1h (3).
                If operation = 1 Then
                    moncalcul4.chiffre1.Text = chiffre2b
                    moncalcul4.chiffre2.Text = chiffre1h
                    moncalcul4.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2b > chiffre1h Then
                        moncalcul4.chiffre1.Text = chiffre2b
                        moncalcul4.chiffre2.Text = chiffre1h
                    Else
                        moncalcul4.chiffre1.Text = chiffre1h
                        moncalcul4.chiffre2.Text = chiffre2b
                    End If
                    moncalcul4.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        moncalcul4.chiffre1.Text = chiffre2b
                        moncalcul4.chiffre2.Text = chiffre1h
                    Else
                        moncalcul4.chiffre1.Text = chiffre1h
                        moncalcul4.chiffre2.Text = chiffre2b
                    End If
                    moncalcul4.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                        moncalcul4.chiffre1.Text = chiffre2b
                        moncalcul4.chiffre2.Text = chiffre1h
                    Else
                        moncalcul4.chiffre1.Text = chiffre1h
                        moncalcul4.chiffre2.Text = chiffre2b
                    End If
                    moncalcul4.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g (2).
                If trd3 = 1 Then


                    If operation = 1 Then
                        moncalcul4.chiffre3.Text = chiffre3d
                        moncalcul4.chiffre4.Text = chiffre1g
                        moncalcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            moncalcul4.chiffre3.Text = chiffre3d
                            moncalcul4.chiffre4.Text = chiffre1g
                        Else
                            moncalcul4.chiffre3.Text = chiffre1g
                            moncalcul4.chiffre4.Text = chiffre3d
                        End If
                        moncalcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            moncalcul4.chiffre3.Text = chiffre3d
                            moncalcul4.chiffre4.Text = chiffre1g
                        Else
                            moncalcul4.chiffre3.Text = chiffre1g
                            moncalcul4.chiffre4.Text = chiffre3d
                        End If
                        moncalcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            moncalcul4.chiffre3.Text = chiffre3d
                            moncalcul4.chiffre4.Text = chiffre1g
                        Else
                            moncalcul4.chiffre3.Text = chiffre1g
                            moncalcul4.chiffre4.Text = chiffre3d
                        End If
                        moncalcul4.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d (6).
                If trh3 = 1 Then

                    If operation = 1 Then
                        moncalcul4.chiffre5.Text = chiffre4g
                        moncalcul4.chiffre6.Text = chiffre1d
                        moncalcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4g > chiffre1d Then
                            moncalcul4.chiffre5.Text = chiffre4g
                            moncalcul4.chiffre6.Text = chiffre1d
                        Else
                            moncalcul4.chiffre5.Text = chiffre1d
                            moncalcul4.chiffre6.Text = chiffre4g
                        End If
                        moncalcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            moncalcul4.chiffre5.Text = chiffre4g
                            moncalcul4.chiffre6.Text = chiffre1d
                        Else
                            moncalcul4.chiffre5.Text = chiffre1d
                            moncalcul4.chiffre6.Text = chiffre4g
                        End If
                        moncalcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                            moncalcul4.chiffre5.Text = chiffre4g
                            moncalcul4.chiffre6.Text = chiffre1d
                        Else
                            moncalcul4.chiffre5.Text = chiffre1d
                            moncalcul4.chiffre6.Text = chiffre4g
                        End If
                        moncalcul4.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    moncalcul4.chiffre3.Text = "/"
                    moncalcul4.chiffre4.Text = "/"
                    moncalcul4.resultat2.Text = "/"
                    moncalcul4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    moncalcul4.chiffre5.Text = "/"
                    moncalcul4.chiffre6.Text = "/"
                    moncalcul4.resultat3.Text = "/"
                    moncalcul4.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    moncalcul4.total.Text = "/"
                    moncalcul4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    moncalcul4.m1.Text = nombrechiffre & " x"
                    moncalcul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        moncalcul4.m3.Text = nombrechiffre & " x"
                        moncalcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        moncalcul4.m5.Text = nombrechiffre & " x"
                        moncalcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No stage snapped, so the tile returns to triangle44_1's position. It was never disabled,
        ' so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_6.Top = triangle44_1.Top
            triangle44_6.Left = triangle44_1.Left
        End If
        ' compteurtriangle counts accepted drops, and the new value is shown in compteur. Rollback
        ' paths leave through Exit Sub before this point, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
