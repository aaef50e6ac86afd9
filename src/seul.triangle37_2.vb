' Handles the mouse release on the draggable piece triangle37_2 on the seul form. It tries to snap
' the piece against a disabled piece already on Panel1 and checks that the touching faces carry
' accepted colour codes. It then opens a calculseul form whose rows pair numbers read from those
' faces with fixed values of triangle37_2. Placement is tried in a fixed order: beside an anchor
' on its right side, beside one on its left side, then below one, and each later attempt runs only
' when the earlier ones snapped nothing. Each attempt finds an anchor within 10 pixels, snaps and
' disables the piece, looks for more disabled neighbours at exact offsets, refuses a spot already
' held by another disabled piece, then fills the form. Shared form fields (the tr flags, the
' chiffre values, couleur, operation) carry state between these steps and the helpers
' couleur_triangle and chiffrage.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Math
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle37_2. Pieces are found by building names of the form
    ''' triangleN_M and scanning Panel1.Controls for a control with that exact name, so only
    ''' controls held directly by Panel1 take part. A piece counts as placed only while its Enabled
    ''' is False.
    ''' </summary>
    Private Sub triangle37_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_2.MouseUpEvent


        ' A right-button release swaps in triangle37_3 at the top of the z-order. The placement
        ' checks below do not run for triangle37_2.
        If e.button = 2 Then
            triangle37_2.Visible = False
            triangle37_3.Visible = True
            triangle37_3.BringToFront()
            Exit Sub
        End If

        ' Only button value 1 clears _mouseDown. Any other value except 2 still runs all the
        ' placement checks below without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The trg, trd and trh flags record, for each of the three attempts, whether the anchor,
        ' the second neighbour and the third neighbour were found. They are shared fields, so they
        ' are reset on every release to keep a previous drop from feeding this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed operand values belonging to triangle37_2 itself. chiffre1g, chiffre1d and
        ' chiffre1h are each paired on the calculation form with the number read from the
        ' neighbour face touching the matching side.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 7

        ' First attempt: a runs over 1..61 and b over 1, 3, 5, so only odd-suffixed names such as
        ' triangle12_3 are tried as anchors. An anchor must be disabled, and triangle37_2's Top
        ' must be above socle1's Top minus the height of triangle1_1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d". couleur
                            ' is read right after couleur_triangle runs with couleur1 set, so that
                            ' call decides the colour test below.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels each way around the point 30 pixels to
                            ' the right of the anchor. Example: an anchor at Left 100, Top 200 and
                            ' the piece at Left 135, Top 205 give differences of 5 and 5, both in
                            ' range, so the piece snaps to Left 130, Top 200.
                            If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left + 30) <= 10 And triangle37_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 are accepted on the anchor's d face
                                ' for this attempt.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same built name before chiffrage runs.
                                    ' chiffred, read afterwards, is taken as the anchor's number
                                    ' and is later paired with chiffre1g.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_2.Top = ctrl.Top
                                    triangle37_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' every search here looks for in other pieces. trg1 = 1
                                    ' unlocks the neighbour checks and the calculation form for
                                    ' this attempt, and it also blocks the other two attempts.
                                    triangle37_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused anchor colour sends the piece back to
                                    ' triangle37_1's position. The handler ends here, so no form
                                    ' is shown and the counter is not changed.
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a

        ' Second neighbour: a disabled odd-suffixed piece whose Left is exactly 30 more than
        ' triangle37_2's and whose Top is equal. No tolerance is needed because the piece was just
        ' snapped to exact coordinates. Its g face must carry colour code 3 or 4, and its number
        ' goes to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If triangle37_2.Left + 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A refused neighbour returns the piece to triangle37_1's
                                        ' position and enables it again, undoing the disable set
                                        ' when it snapped. The flags already set are dropped
                                        ' because the handler ends before the form is built.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If

        ' Third neighbour: a disabled odd-suffixed piece exactly 53 pixels above at the same Left.
        ' Its b face must carry colour code 1 or 4, and its number goes to chiffre4b to pair with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next g
            Next f
        End If

        ' Occupancy check over even-suffixed names (i = 2, 4, 6, as in triangle5_4). If another
        ' disabled piece already sits at exactly the same Top and Left, the drop is refused. This
        ' loop runs even when no anchor was found, and exiting here also skips the form and the
        ' counter update.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle37_2, which was disabled when it
                            ' snapped, from matching its own position.
                            If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                triangle37_2.Enabled = True
                                triangle37_2.Top = triangle37_1.Top
                                triangle37_2.Left = triangle37_1.Left
                                triangle37_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next i
        Next h


        ' A new calculseul form is created and shown for each successful attempt. Timer2 is
        ' started and valide.Text is set to "1" before the operand labels are filled.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1" ' chargement du timer
            ' operation picks the sign and the operand order. For 1 the anchor's number always
            ' comes first: with chiffre2d = 3 the first row reads 3 + 1.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g

                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For operation 2 (and 4 below) the value that compares greater by > goes first.
                ' With chiffre2d = 3 the row reads 3 - 1. On a tie the else branch puts chiffre1g
                ' first, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Randomize reseeds first, and the result only decides which operand is
                ' shown first.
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

            ' The second row is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same per-operation rules as the first row.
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

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, under the same
            ' rules.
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

            ' A row with no neighbour shows "/" in both operands and in its result box, and that
            ' result box is disabled.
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

            ' total is disabled only when both extra rows are missing. A form with only the anchor
            ' row shows "/" there.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operand labels of each filled row get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels untouched.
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

        ' Second attempt, run only when no right-side anchor was found. Here the anchor sits 30
        ' pixels to the right of the piece, so the target Left is ctrl.Left - 30. Its g face must
        ' carry code 3 or 4, and its number goes to chiffre2g to pair with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and the piece at Left
                                ' 165, Top 96 give 165 - 170 = -5 and -4, both within 10, so the
                                ' piece snaps to Left 170, Top 100.
                                If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left - 30) <= 10 And triangle37_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_2.Top = ctrl.Top
                                        triangle37_2.Left = ctrl.Left - 30
                                        triangle37_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and it is never
                                        ' reset in this handler.
                                        gauche = 1

                                    Else
                                        ' Same early return as in the first attempt: a refused
                                        ' anchor colour ends the handler without a form or a
                                        ' count.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' The second neighbour for this attempt lies exactly 30 pixels to the left. Its d face
            ' (code 2 or 4) supplies chiffre3d, which is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The upper neighbour check matches the first attempt: exactly 53 pixels above at the
            ' same Left, with a b face of code 1 or 4, and its value goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next g
                Next f
            End If

            ' Same occupancy check as before, run again after a possible left-side snap. Any
            ' disabled even-suffixed piece at the identical position refuses the drop.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next i
            Next h


            ' The form is filled the same way as in the first attempt. Its rows are chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1" ' chargement du timer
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


        ' Third attempt, run only when neither side anchor was found. The anchor lies 53 pixels
        ' above, so the target is ctrl.Top + 53 at the same Left, and its b face must carry code 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 50 and the piece at Top 160,
                                ' Left 45 give 160 - 100 - 53 = 7 and -5, both within 10, so the
                                ' piece snaps to Top 153, Left 50.
                                If triangle37_2.Top - ctrl.Top - 53 <= 10 And triangle37_2.Top - ctrl.Top - 53 >= -10 And triangle37_2.Left - ctrl.Left <= 10 And triangle37_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle37_2.Top = ctrl.Top + 53
                                        triangle37_2.Left = ctrl.Left

                                        triangle37_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' Neighbours for this attempt sit beside the piece. The one exactly 30 pixels to the
            ' left must show code 2 or 4 on its d face and gives chiffre3d, which is paired with
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If


            ' The one exactly 30 pixels to the right must show code 3 or 4 on its g face and gives
            ' chiffre4g, which is paired with chiffre1d. Here trh3 marks this right-hand
            ' neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61 ' deuxieme chiffre du triangle_   de .1 à .5         
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle37_2.Left + 30 = ctrl3.Left And triangle37_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next g
                Next f
            End If

            ' Occupancy check repeated after a possible snap below an anchor, with the same rules
            ' as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next i
            Next h


            ' Rows here are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d, with the same sign and ordering rules for each operation.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1" ' chargement du timer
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

        ' No attempt snapped the piece, so it goes back to triangle37_1's position. Enabled is not
        ' changed, since a search that snapped nothing never disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_2.Top = triangle37_1.Top
            triangle37_2.Left = triangle37_1.Left
        End If

        ' compteurtriangle counts successful placements and is shown in compteur. Any path that
        ' exited early never reaches this line, so refused drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
