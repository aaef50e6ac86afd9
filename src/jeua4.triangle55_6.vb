' Handles the release of the draggable piece triangle55_6 on Panel1. It tries to snap the piece
' against a placed odd-suffix piece, checks the piece's other neighbours, and then opens a
' calculseul form with one arithmetic row per matched side. Three anchor attempts run in order: a
' placed piece about 30 px to the left, one about 30 px to the right, then one about 53 px above;
' each later attempt runs only if the earlier ones set no flag. After a snap, the neighbour checks
' compare exact coordinates, and an overlap check against even-suffix pieces can still undo the
' placement. State is carried through form fields: couleur_triangle is called right after couleur1
' is set, and chiffrage right after chiffre is set, before couleur or chiffreg/chiffred/chiffreb
' are read. An accepted drop raises compteurtriangle, and every rejection moves the piece back
' onto triangle55_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

#Region "triangle55"
    ''' <summary>
    ''' Any button value other than 2 runs the whole placement logic below. Only button 1 also
    ''' clears _mouseDown, so other buttons leave it as it was.
    ''' </summary>
    Private Sub triangle55_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_6.MouseUpEvent

        ' The right button swaps in triangle55_1 and brings it to front. The handler stops there, so
        ' the checks below do not run for triangle55_6.
        If e.button = 2 Then
            ' Only visibility changes here: triangle55_6 keeps the Top and Left where the drag
            ' left it, and no flags or counters are touched.
            triangle55_6.Visible = False
            triangle55_1.Visible = True
            triangle55_1.BringToFront()
            Return
        End If

        If e.button = 1 Then
            ' This is cleared before any of the early Returns below, so every rejection path still
            ' leaves _mouseDown False for a left-button release.
            _mouseDown = False
        End If
        ' The nine flags are fields, and the branch selection, result rows and counter at the end
        ' all read them. Resetting them on every release stops a 1 left over from the previous
        ' drop from choosing the wrong branch or filling a row.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own fixed values 1, 5 and 8. Each result row pairs one of them
        ' with a value read from a neighbouring piece.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8

        ' First anchor attempt. Every name from triangle1_1 to triangle61_5 with suffix 1, 3 or 5
        ' is looked up by scanning all of Panel1.Controls, so one pass costs 183 names times the
        ' control count. Odd suffixes never produce "triangle55_6", so the piece cannot match
        ' itself here.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls count as placed pieces, the same way this handler
                        ' disables triangle55_6 when it snaps. The height test only accepts drops
                        ' whose Top is less than socle1.Top minus one triangle height: with
                        ' socle1.Top 500 and a height of 53, Top must be under 447.
                        If ctrl.Enabled = False And (triangle55_6.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". The length 12 only caps how much
                            ' is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 has to be
                            ' assigned first, as on the line above.
                            couleur_triangle()
                            ' This is an inclusive 10 px window around the spot 30 px to the right
                            ' of ctrl, on both axes. Example: ctrl at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give 7 and -5, both in range, so the piece
                            ' snaps to Left 130, Top 200.
                            If (triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10) And (triangle55_6.Left - (ctrl.Left + 30) <= 10 And triangle55_6.Left - (ctrl.Left + 30) >= -10) Then


                                ' Any couleur from 1 to 4 accepts this anchor. A piece inside the
                                ' window with any other couleur rejects the whole drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre is built from the same name as couleur1, so the
                                    ' value read next belongs to the same side whose couleur was
                                    ' just checked.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    ' chiffre2d is the neighbour's value that row 1 of the result
                                    ' form pairs with chiffre1g.
                                    chiffre2d = chiffred

                                    ' Snapping writes exact coordinates, so the later neighbour
                                    ' passes can use strict equality instead of a tolerance.
                                    triangle55_6.Top = ctrl.Top
                                    triangle55_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, matching how the
                                    ' Enabled = False filters in this handler treat other pieces.
                                    triangle55_6.Enabled = False

                                    ' The scan keeps going after a match, so a later matching
                                    ' control in the same loops can overwrite chiffre2d and the
                                    ' snap position.
                                    trg1 = 1
                                Else
                                    ' A rejection moves the piece onto triangle55_1's position.
                                    ' Enabled is left as it is on this path, and the Return skips
                                    ' the counter.
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    Return
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' The neighbour passes run only after a snap, and they compare against the snapped
        ' coordinates.
        If trg1 = 1 Then

            ' Second pass: look for a placed odd-suffix piece exactly 30 px to the right at the
            ' same Top, read through its "g" value.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Equality is exact. If the piece snapped to Left 130, Top 200,
                                ' only a piece at Left 160, Top 200 counts. A piece one pixel off
                                ' is simply ignored, not rejected.
                                If triangle55_6.Left + 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then


                                    ' Only couleur 2 or 4 accepts this neighbour. Any other value
                                    ' on an exactly adjacent piece rejects the whole drop, even
                                    ' though the snap has already happened.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Re-enabling undoes the Enabled = False set at the snap,
                                        ' so the returned piece no longer counts as placed.
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third pass: look for a placed piece exactly 53 px higher at the same Left, read through
        ' its "b" value.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: a piece snapped at Top 200, Left 130 looks for a piece
                                ' at Top 147, Left 130.
                                If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then


                                    ' Only couleur 3 or 4 accepts the upper neighbour. Any other
                                    ' value rejects the drop and re-enables the piece.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        ' chiffre4b is paired with chiffre1h in row 3.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap pass. Suffixes 2, 4 and 6 include triangle55_6 itself, which is why its name is
        ' excluded below. Any other placed even-suffix piece at exactly the same Top and Left
        ' rejects the drop. This pass also runs when nothing snapped, and then compares the raw
        ' drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                triangle55_6.Enabled = True
                                triangle55_6.Top = triangle55_1.Top
                                triangle55_6.Left = triangle55_1.Left
                                triangle55_6.Enabled = True
                                ' Returning here skips the result form and the counter, so a drop
                                ' rejected for overlap is never counted.
                                Return
                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' The result form is built only after the anchor, both neighbour passes and the overlap
        ' check have all succeeded. Each row is filled according to the flag of its pass.
        If trg1 = 1 Then
            ' A new calculseul is created on every accepted drop, and it is shown before its
            ' fields are filled. Numeric values are turned into text by the Text assignments.
            Dim result As New calculseul
            result.Show()

            ' Row 1 pairs chiffre2d with chiffre1g. If operation is outside 1 to 4, no row-1 field
            ' is written at all.
            If operation = 1 Then
                result.chiffre1.Text = chiffre2d
                result.chiffre2.Text = chiffre1g
                result.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts whichever value compares greater first: chiffre2d 3 with
                ' chiffre1g 1 reads "3 - 1", and 0 with 1 reads "1 - 0". Equal values take the
                ' Else order, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd + 1)
                ' is always 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, so the first operand
                ' is never the smaller one.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was accepted. It pairs chiffre3g
            ' with chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    result.chiffre3.Text = chiffre3g
                    result.chiffre4.Text = chiffre1d
                    result.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The seed is reset for each multiplication row, so each row's operand order
                    ' is drawn separately.
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the upper neighbour was accepted, and it pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    result.chiffre5.Text = chiffre4b
                    result.chiffre6.Text = chiffre1h
                    result.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                    Else
                        result.chiffre5.Text = chiffre1h
                        result.chiffre6.Text = chiffre4b
                    End If
                    result.signe3.Text = ":"
                End If
            End If

            ' A row without an accepted neighbour shows "/" for both operands, and its resultat
            ' box is disabled.
            If trd1 = 0 Then
                result.chiffre3.Text = "/"
                result.chiffre4.Text = "/"
                result.resultat2.Text = "/"
                result.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                result.chiffre5.Text = "/"
                result.chiffre6.Text = "/"
                result.resultat3.Text = "/"
                result.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are empty, which means a single-row
            ' result.
            If trd1 = 0 And trh1 = 0 Then

                result.total.Text = "/"
                result.total.Enabled = False
            End If
            ' With chiffremultiple 1, the m labels of each filled row show nombrechiffre followed
            ' by " x", so 3 gives "3 x". The labels of empty rows are left untouched.
            If chiffremultiple = 1 Then
                result.m1.Text = CStr(nombrechiffre) & " x"
                result.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    result.m3.Text = CStr(nombrechiffre) & " x"
                    result.m4.Text = CStr(nombrechiffre) & " x"
                End If

                If trh1 = 1 Then
                    result.m5.Text = CStr(nombrechiffre) & " x"
                    result.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Second anchor attempt, reached only when the first found no piece in range. The anchor
        ' here is a placed piece about 30 px to the right, read through its "g" value.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit under socle1 applies as in the first attempt.
                            If ctrl.Enabled = False And (triangle55_6.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' This window is centred on ctrl.Left - 30. Example: ctrl at Left
                                ' 160, Top 200 and a drop at Left 125, Top 206 give -5 and 6, so
                                ' the piece snaps to Left 130, Top 200.
                                If (triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10) And (triangle55_6.Left - (ctrl.Left - 30) <= 10 And triangle55_6.Left - (ctrl.Left - 30) >= -10) Then


                                    ' This anchor accepts only couleur 2 or 4, the same rule as
                                    ' for the right-hand neighbour in the first attempt.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' attempt.
                                        chiffre2g = chiffreg

                                        triangle55_6.Top = ctrl.Top
                                        triangle55_6.Left = ctrl.Left - 30
                                        triangle55_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        ' As in the first attempt's anchor rejection, Enabled is
                                        ' left untouched and the counter is skipped.
                                        Return
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Next comes the left-hand neighbour, exactly 30 px to the left, read through its "d"
            ' value. Any couleur from 1 to 4 accepts it.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 130 looks for a piece at
                                    ' Left 100 with the same Top.
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as in the first attempt. It sets trh2 and
            ' writes chiffre4b for row 3.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated against the position this attempt snapped to.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Return
                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' This attempt's rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim result As New calculseul
                result.Show()

                If operation = 1 Then
                    result.chiffre1.Text = chiffre2g
                    result.chiffre2.Text = chiffre1d
                    result.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater value goes first for subtraction here as well: chiffre2g 2 with
                    ' chiffre1d 5 reads "5 - 2".
                    If chiffre2g > chiffre1d Then
                        result.chiffre1.Text = chiffre2g
                        result.chiffre2.Text = chiffre1d
                    Else
                        result.chiffre1.Text = chiffre1d
                        result.chiffre2.Text = chiffre2g
                    End If
                    result.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order is chosen at random, as in the first attempt, with mul 1
                    ' keeping the neighbour's value first.
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        result.chiffre1.Text = chiffre2g
                        result.chiffre2.Text = chiffre1d
                    Else
                        result.chiffre1.Text = chiffre1d
                        result.chiffre2.Text = chiffre2g
                    End If
                    result.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        result.chiffre1.Text = chiffre2g
                        result.chiffre2.Text = chiffre1d
                    Else
                        result.chiffre1.Text = chiffre1d
                        result.chiffre2.Text = chiffre2g
                    End If
                    result.signe1.Text = ":"
                End If


                ' Row 2 of this attempt is filled from the left-hand neighbour's chiffre3d and
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        result.chiffre3.Text = chiffre3d
                        result.chiffre4.Text = chiffre1g
                        result.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the upper neighbour's chiffre4b against chiffre1h, under the same
                ' operator rules.
                If trh2 = 1 Then
                    If operation = 1 Then
                        result.chiffre5.Text = chiffre4b
                        result.chiffre6.Text = chiffre1h
                        result.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            result.chiffre5.Text = chiffre4b
                            result.chiffre6.Text = chiffre1h
                        Else
                            result.chiffre5.Text = chiffre1h
                            result.chiffre6.Text = chiffre4b
                        End If
                        result.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            result.chiffre5.Text = chiffre4b
                            result.chiffre6.Text = chiffre1h
                        Else
                            result.chiffre5.Text = chiffre1h
                            result.chiffre6.Text = chiffre4b
                        End If
                        result.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            result.chiffre5.Text = chiffre4b
                            result.chiffre6.Text = chiffre1h
                        Else
                            result.chiffre5.Text = chiffre1h
                            result.chiffre6.Text = chiffre4b
                        End If
                        result.signe3.Text = ":"
                    End If
                End If
                ' Rows without an accepted neighbour get "/" placeholders, and their resultat
                ' boxes are disabled.
                If trd2 = 0 Then
                    result.chiffre3.Text = "/"
                    result.chiffre4.Text = "/"
                    result.resultat2.Text = "/"
                    result.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    result.chiffre5.Text = "/"
                    result.chiffre6.Text = "/"
                    result.resultat3.Text = "/"
                    result.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    result.total.Text = "/"
                    result.total.Enabled = False
                End If

                ' Multiplier labels are written only for rows that were filled, as in the first
                ' attempt.
                If chiffremultiple = 1 Then
                    result.m1.Text = CStr(nombrechiffre) & " x"
                    result.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        result.m3.Text = CStr(nombrechiffre) & " x"
                        result.m4.Text = CStr(nombrechiffre) & " x"
                    End If

                    If trh2 = 1 Then
                        result.m5.Text = CStr(nombrechiffre) & " x"
                        result.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Third anchor attempt, reached only when neither horizontal anchor was found. The anchor
        ' is a placed piece about 53 px above, read through its "b" value.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle55_6.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' Example: ctrl at Top 147, Left 100 and a drop at Top 205, Left
                                ' 96 give 205 - 147 - 53 = 5 and -4, so the piece snaps to Top
                                ' 200, Left 100.
                                If (triangle55_6.Top - ctrl.Top - 53 <= 10 And triangle55_6.Top - ctrl.Top - 53 >= -10) And (triangle55_6.Left - ctrl.Left <= 10 And triangle55_6.Left - ctrl.Left >= -10) Then

                                    ' Only couleur 3 or 4 accepts this anchor, the same rule as
                                    ' for the upper neighbour in the other attempts.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row 1 of this
                                        ' attempt.
                                        chiffre2b = chiffreb
                                        triangle55_6.Top = ctrl.Top + 53
                                        triangle55_6.Left = ctrl.Left
                                        triangle55_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        Return
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' With the anchor already above, this attempt checks the left neighbour and then the
            ' right one. There is no upward pass here.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' The left neighbour must sit exactly 30 px to the left. Its
                                    ' "d" value becomes chiffre3d, which row 2 pairs with
                                    ' chiffre1g.
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    ' The right neighbour must sit exactly 30 px to the right.
                                    ' Here trh3 flags row 3 even though this neighbour is
                                    ' horizontal.
                                    If triangle55_6.Left + 30 = ctrl3.Left And triangle55_6.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            ' chiffre4g is paired with chiffre1d in row 3.
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again against the snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Return
                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' This attempt's rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim result As New calculseul
                result.Show()

                If operation = 1 Then
                    result.chiffre1.Text = chiffre2b
                    result.chiffre2.Text = chiffre1h
                    result.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater value goes first: chiffre2b 9 with chiffre1h 8 reads "9 - 8".
                    If chiffre2b > chiffre1h Then
                        result.chiffre1.Text = chiffre2b
                        result.chiffre2.Text = chiffre1h
                    Else
                        result.chiffre1.Text = chiffre1h
                        result.chiffre2.Text = chiffre2b
                    End If
                    result.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        result.chiffre1.Text = chiffre2b
                        result.chiffre2.Text = chiffre1h
                    Else
                        result.chiffre1.Text = chiffre1h
                        result.chiffre2.Text = chiffre2b
                    End If
                    result.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        result.chiffre1.Text = chiffre2b
                        result.chiffre2.Text = chiffre1h
                    Else
                        result.chiffre1.Text = chiffre1h
                        result.chiffre2.Text = chiffre2b
                    End If
                    result.signe1.Text = ":"
                End If


                ' Row 2 is filled from the left-hand neighbour found in this attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        result.chiffre3.Text = chiffre3d
                        result.chiffre4.Text = chiffre1g
                        result.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result.chiffre3.Text = chiffre3d
                            result.chiffre4.Text = chiffre1g
                        Else
                            result.chiffre3.Text = chiffre1g
                            result.chiffre4.Text = chiffre3d
                        End If
                        result.signe2.Text = ":"
                    End If
                End If


                ' Row 3 uses trh3, which is set by this attempt's right-hand check.
                If trh3 = 1 Then
                    If operation = 1 Then
                        result.chiffre5.Text = chiffre4g
                        result.chiffre6.Text = chiffre1d
                        result.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            result.chiffre5.Text = chiffre4g
                            result.chiffre6.Text = chiffre1d
                        Else
                            result.chiffre5.Text = chiffre1d
                            result.chiffre6.Text = chiffre4g
                        End If
                        result.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            result.chiffre5.Text = chiffre4g
                            result.chiffre6.Text = chiffre1d
                        Else
                            result.chiffre5.Text = chiffre1d
                            result.chiffre6.Text = chiffre4g
                        End If
                        result.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            result.chiffre5.Text = chiffre4g
                            result.chiffre6.Text = chiffre1d
                        Else
                            result.chiffre5.Text = chiffre1d
                            result.chiffre6.Text = chiffre4g
                        End If
                        result.signe3.Text = ":"
                    End If
                End If
                ' Empty rows get the same "/" placeholders and disabled resultat boxes as in the
                ' other attempts.
                If trd3 = 0 Then
                    result.chiffre3.Text = "/"
                    result.chiffre4.Text = "/"
                    result.resultat2.Text = "/"
                    result.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    result.chiffre5.Text = "/"
                    result.chiffre6.Text = "/"
                    result.resultat3.Text = "/"
                    result.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    result.total.Text = "/"
                    result.total.Enabled = False
                End If
                ' The multiplier labels follow the same filled-row rule.
                If chiffremultiple = 1 Then
                    result.m1.Text = CStr(nombrechiffre) & " x"
                    result.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        result.m3.Text = CStr(nombrechiffre) & " x"
                        result.m4.Text = CStr(nombrechiffre) & " x"
                    End If

                    If trh3 = 1 Then
                        result.m5.Text = CStr(nombrechiffre) & " x"
                        result.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' This is reached only when no early Return fired and no attempt found an anchor. The
        ' piece goes back to triangle55_1's position, stays enabled, and is not counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle55_6.Top = triangle55_1.Top
            triangle55_6.Left = triangle55_1.Left

        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later attempt requires the
        ' earlier flags to be 0. So each accepted drop raises the counter by exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            ' The new count is shown in compteur, turned into text by the assignment.
            compteur.Text = compteurtriangle

        End If

    End Sub
#End Region
End Class
