' Handles the mouse release on the triangle31_1 piece and tries to snap it onto the board next to
' pieces already placed. Three placement modes are tried in turn: beside a placed piece's right
' side, beside its left side, or above it. The first mode that snaps wins. After a snap, the
' handler checks the neighbours at the new spot and rejects clashes or overlaps. If accepted, it
' opens a calculseul form holding one operation row per matching edge and increments the
' placed-piece counter. Disabled controls in Panel1 mark placed pieces, and triangle31_2's
' position is where the piece returns whenever a placement fails.
Imports System.Resources
Imports AxTransPicture

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A right-button release ends the handler at once. Otherwise the three placement modes run in
    ''' order, each guarded by the flags of the modes before it, and any rejection leaves through
    ''' Exit Sub before the counter or the exercise form is touched.
    ''' </summary>
    Private Sub triangle31_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_1.MouseUpEvent
       
        ' Button 2 is the right button, and triangle31_2 is shown in place of triangle31_1. The
        ' snapping checks below do not run for triangle31_1 on that release.
        If e.button = 2 Then
            triangle31_1.Visible = False
            triangle31_2.Visible = True
            triangle31_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag; other buttons except the right one fall
        ' through to the snapping logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are reset on every release. trg1, trg2 and trg3 record which mode snapped the
        ' piece. The matching trd and trh flags record whether a second and third neighbouring
        ' edge also matched, and they decide which rows of the exercise form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own three edges. Each one is paired with the number read
        ' from the touching edge of a neighbour: chiffre1g and chiffre1d on the side rows,
        ' chiffre1b on the lower row.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8
        ' Candidate anchors are found by name: numbers 1 to 61 with even suffixes 2, 4 and 6. The
        ' whole Panel1 control list is scanned for each generated name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, since being disabled is what marks a piece
                        ' as already placed. Anchors must also sit higher than socle1's top minus
                        ' one piece height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_4" becomes "coul12_4d". couleur_triangle then leaves its
                            ' result in couleur, which is tested below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This allows a 10-pixel tolerance around the slot directly right of
                            ' the anchor, 30 px from its Left. For example, an anchor at Left 100,
                            ' Top 200 and this piece at Left 135, Top 195 give 5 and -5, both in
                            ' range, so it snaps.
                            If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left + 30) <= 10 And triangle31_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 accept a piece on this side. Any other code
                                ' sends the piece back to triangle31_2's position and ends the
                                ' handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads the number tied to the same edge name and
                                    ' leaves it in chiffred, which becomes the first operand of
                                    ' row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact slot, so the neighbour checks
                                    ' that follow can use exact equality instead of a tolerance.
                                    triangle31_1.Top = ctrl.Top
                                    triangle31_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for later scans.
                                    ' Rejections further down set it back to Enabled before
                                    ' returning it.
                                    triangle31_1.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now fixed, this looks one slot further right for a placed piece whose
        ' left edge touches it.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match against the snapped position: the neighbour must sit
                                ' 30 px to the right at the same height.
                                If triangle31_1.Left + 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                    ' The touching edge must carry code 3 or 4. A neighbour with
                                    ' any other code makes the whole placement fail, even though
                                    ' the first edge matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the snap means moving back and re-enabling, so
                                        ' the piece is no longer treated as placed.
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed piece directly below, whose top is exactly 53 px under this
        ' piece's top at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then
                                    ' The lower contact accepts codes 1 or 4. Its number is kept
                                    ' in chiffre4h for the third row of the exercise.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        triangle31_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against odd-suffix pieces (1, 3 and 5). If a placed one occupies exactly
        ' the snapped position, the placement is undone. It runs after the neighbour checks, so
        ' the exercise form and counter are never reached in that case.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The name test keeps the piece from matching itself, since it is
                            ' disabled and sits at its own position after snapping.
                            If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle31_1") Then
                                triangle31_1.Enabled = True

                                triangle31_1.Top = triangle31_2.Top
                                triangle31_1.Left = triangle31_2.Left
                                triangle31_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Once every check has passed, a fresh calculseul form is shown. Its first row always
        ' pairs the anchor's number with this piece's matching edge.
        If trg1 = 1 Then
            Dim calctri As New calculseul
            calctri.Show()
            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication, 4
            ' division. With any other value the operand and sign boxes keep whatever the form
            ' starts with.
            If operation = 1 Then

                calctri.chiffre1.Text = chiffre2d
                calctri.chiffre2.Text = chiffre1g
                calctri.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, 5 against chiffre1g =
                ' 2 gives "5 - 2", and 1 against 2 gives "2 - 1", so the difference is never
                ' negative.
                If chiffre2d > chiffre1g Then

                    calctri.chiffre1.Text = chiffre2d
                    calctri.chiffre2.Text = chiffre1g
                Else

                    calctri.chiffre1.Text = chiffre1g
                    calctri.chiffre2.Text = chiffre2d
                End If
                calctri.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. This only randomises which operand is shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calctri.chiffre1.Text = chiffre2d
                    calctri.chiffre2.Text = chiffre1g
                Else

                    calctri.chiffre1.Text = chiffre1g
                    calctri.chiffre2.Text = chiffre2d
                End If
                calctri.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also places the larger value first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then

                    calctri.chiffre1.Text = chiffre2d
                    calctri.chiffre2.Text = chiffre1g
                Else

                    calctri.chiffre1.Text = chiffre1g
                    calctri.chiffre2.Text = chiffre2d
                End If
                calctri.signe1.Text = ":"
            End If
            ' Row two appears only if the second neighbour check matched. It pairs that
            ' neighbour's number with this piece's other side value chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    calctri.chiffre3.Text = chiffre3g
                    calctri.chiffre4.Text = chiffre1d
                    calctri.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calctri.chiffre3.Text = chiffre3g
                        calctri.chiffre4.Text = chiffre1d
                    Else
                        calctri.chiffre3.Text = chiffre1d
                        calctri.chiffre4.Text = chiffre3g
                    End If
                    calctri.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calctri.chiffre3.Text = chiffre3g
                        calctri.chiffre4.Text = chiffre1d
                    Else
                        calctri.chiffre3.Text = chiffre1d
                        calctri.chiffre4.Text = chiffre3g
                    End If
                    calctri.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then


                        calctri.chiffre3.Text = chiffre3g
                        calctri.chiffre4.Text = chiffre1d
                    Else

                        calctri.chiffre3.Text = chiffre1d
                        calctri.chiffre4.Text = chiffre3g
                    End If
                    calctri.signe2.Text = ":"
                End If

            End If
            ' Row three pairs the number from the piece below with this piece's lower value
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calctri.chiffre5.Text = chiffre4h
                    calctri.chiffre6.Text = chiffre1b
                    calctri.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calctri.chiffre5.Text = chiffre4h
                        calctri.chiffre6.Text = chiffre1b
                    Else
                        calctri.chiffre5.Text = chiffre1b
                        calctri.chiffre6.Text = chiffre4h
                    End If
                    calctri.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calctri.chiffre5.Text = chiffre4h
                        calctri.chiffre6.Text = chiffre1b
                    Else
                        calctri.chiffre5.Text = chiffre1b
                        calctri.chiffre6.Text = chiffre4h
                    End If
                    calctri.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calctri.chiffre5.Text = chiffre4h
                        calctri.chiffre6.Text = chiffre1b
                    Else
                        calctri.chiffre5.Text = chiffre1b
                        calctri.chiffre6.Text = chiffre4h
                    End If
                    calctri.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour get "/" in every box, and their result field is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calctri.chiffre3.Text = "/"
                calctri.chiffre4.Text = "/"
                calctri.resultat2.Text = "/"
                calctri.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calctri.chiffre5.Text = "/"
                calctri.chiffre6.Text = "/"
                calctri.resultat3.Text = "/"
                calctri.resultat3.Enabled = False
            End If
            ' With only row one present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calctri.total.Text = "/"
                calctri.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of every shown row gets a "<nombrechiffre>
            ' x" prefix label. Rows shown as "/" keep their prefixes untouched.
            If chiffremultiple = 1 Then
                calctri.m1.Text = nombrechiffre & " x"
                calctri.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calctri.m3.Text = nombrechiffre & " x"
                    calctri.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calctri.m5.Text = nombrechiffre & " x"
                    calctri.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second mode, tried only when the right-side snap did not happen: the piece snaps into
        ' the slot 30 px left of a placed anchor and reads the anchor's left-edge code.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance, now around ctrl.Left - 30. For example,
                                ' an anchor at Left 100 makes the target 70, so a piece released
                                ' at Left 78 still snaps, but one at Left 81 does not.
                                If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left - 30) <= 10 And triangle31_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 or 4 accept this side. The anchor's number becomes
                                    ' chiffre2g, which is paired with chiffre1d in row one.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_1.Top = ctrl.Top
                                        triangle31_1.Left = ctrl.Left - 30
                                        triangle31_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; the handler itself
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A further placed piece exactly 30 px to the left must offer code 2 or 4 on its right
            ' edge. Its number fills row two against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a piece directly below is the same as in the first mode, with its
            ' outcome kept in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the new snapped position, with the same undo and
            ' exit.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle31_1") Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The form is built as in the first mode, but row one pairs the anchor's number with
            ' chiffre1d and row two pairs the further-left neighbour with chiffre1g.
            If trg2 = 1 Then
                Dim calctri As New calculseul
                calctri.Show()
                If operation = 1 Then
                    calctri.chiffre1.Text = chiffre2g
                    calctri.chiffre2.Text = chiffre1d
                    calctri.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Again the larger value comes first for subtraction, so "-" never gives a
                    ' negative result.
                    If chiffre2g > chiffre1d Then

                        calctri.chiffre1.Text = chiffre2g
                        calctri.chiffre2.Text = chiffre1d
                    Else
                        calctri.chiffre1.Text = chiffre1d
                        calctri.chiffre2.Text = chiffre2g
                    End If
                    calctri.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calctri.chiffre1.Text = chiffre2g
                        calctri.chiffre2.Text = chiffre1d
                    Else
                        calctri.chiffre1.Text = chiffre1d
                        calctri.chiffre2.Text = chiffre2g
                    End If
                    calctri.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calctri.chiffre1.Text = chiffre2g
                        calctri.chiffre2.Text = chiffre1d
                    Else
                        calctri.chiffre1.Text = chiffre1d
                        calctri.chiffre2.Text = chiffre2g
                    End If
                    calctri.signe1.Text = ":"
                End If
                ' Row two is filled only when the further-left neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calctri.chiffre3.Text = chiffre3d
                        calctri.chiffre4.Text = chiffre1g
                        calctri.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else
                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If
                        calctri.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else
                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If
                        calctri.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else
                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If

                        calctri.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the lower neighbour's chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calctri.chiffre5.Text = chiffre4h
                        calctri.chiffre6.Text = chiffre1b
                        calctri.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If
                        calctri.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If
                        calctri.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If


                        calctri.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and locked in the same way as in the first mode.
                If trd2 = 0 Then
                    calctri.chiffre3.Text = "/"
                    calctri.chiffre4.Text = "/"
                    calctri.resultat2.Text = "/"
                    calctri.resultat2.Enabled = False
                End If
                If trh2 = 0 Then


                    calctri.chiffre5.Text = "/"
                    calctri.chiffre6.Text = "/"
                    calctri.resultat3.Text = "/"
                    calctri.resultat3.Enabled = False
                End If
                ' Both extra rows being absent leaves only row one, so the total is blanked too.
                If trd2 = 0 And trh2 = 0 Then

                    calctri.total.Text = "/"
                    calctri.total.Enabled = False
                End If
                ' Prefix labels go only on rows that are actually shown.
                If chiffremultiple = 1 Then
                    calctri.m1.Text = nombrechiffre & " x"
                    calctri.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calctri.m3.Text = nombrechiffre & " x"
                        calctri.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calctri.m5.Text = nombrechiffre & " x"
                        calctri.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third mode, tried only when neither side snap happened: the piece snaps on top of a
        ' placed anchor, reading the anchor's "h" edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test is centred on a spot 53 px above the anchor with the
                                ' same Left. For example, an anchor at Top 300 and this piece at
                                ' Top 250 give 250 - 300 + 53 = 3, which is in range.
                                If triangle31_1.Top - ctrl.Top + 53 <= 10 And triangle31_1.Top - ctrl.Top + 53 >= -10 And triangle31_1.Left - ctrl.Left <= 10 And triangle31_1.Left - ctrl.Left >= -10 Then
                                    ' Codes 1 or 4 accept the piece. The anchor's number becomes
                                    ' chiffre2h, which row one pairs with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' This snaps exactly one piece height (53 px) above the
                                        ' anchor, the same spacing the below-checks of the other
                                        ' modes use.
                                        triangle31_1.Top = ctrl.Top - 53
                                        triangle31_1.Left = ctrl.Left
                                        triangle31_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_1.Top = triangle31_2.Top
                                        triangle31_1.Left = triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' After stacking, a placed piece exactly 30 px to the left with code 2 or 4 on its
            ' right edge supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece 30 px to the right with code 3 or 4 is checked next. It also sets
            ' trd3, and its number goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle31_1.Left + 30 = ctrl3.Left And triangle31_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle31_1.Top = triangle31_2.Top
                                            triangle31_1.Left = triangle31_2.Left
                                            triangle31_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check then runs against odd-suffix placed pieces at the stacked
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle31_1") Then
                                    triangle31_1.Enabled = True
                                    triangle31_1.Top = triangle31_2.Top
                                    triangle31_1.Left = triangle31_2.Left
                                    triangle31_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Row one of this mode pairs the lower anchor's chiffre2h with chiffre1b. Row two,
            ' when present, shows chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calctri As New calculseul
                calctri.Show()
                If operation = 1 Then
                    calctri.chiffre1.Text = chiffre2h
                    calctri.chiffre2.Text = chiffre1b
                    calctri.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calctri.chiffre1.Text = chiffre2h
                        calctri.chiffre2.Text = chiffre1b
                    Else
                        calctri.chiffre1.Text = chiffre1b
                        calctri.chiffre2.Text = chiffre2h
                    End If
                    calctri.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calctri.chiffre1.Text = chiffre2h
                        calctri.chiffre2.Text = chiffre1b
                    Else

                        calctri.chiffre1.Text = chiffre1b
                        calctri.chiffre2.Text = chiffre2h
                    End If
                    calctri.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calctri.chiffre1.Text = chiffre2h
                        calctri.chiffre2.Text = chiffre1b
                    Else
                        calctri.chiffre1.Text = chiffre1b
                        calctri.chiffre2.Text = chiffre2h
                    End If
                    calctri.signe1.Text = ":"
                End If

                ' Row two is shown whenever either side-neighbour check in this mode set trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calctri.chiffre3.Text = chiffre3d
                        calctri.chiffre4.Text = chiffre1g
                        calctri.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else

                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If
                        calctri.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else

                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If
                        calctri.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calctri.chiffre3.Text = chiffre3d
                            calctri.chiffre4.Text = chiffre1g
                        Else

                            calctri.chiffre3.Text = chiffre1g
                            calctri.chiffre4.Text = chiffre3d
                        End If
                        calctri.signe2.Text = ":"
                    End If
                End If
                ' Row three of this mode is shown only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calctri.chiffre5.Text = chiffre4h
                        calctri.chiffre6.Text = chiffre1b
                        calctri.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If
                        calctri.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If
                        calctri.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calctri.chiffre5.Text = chiffre4h
                            calctri.chiffre6.Text = chiffre1b
                        Else
                            calctri.chiffre5.Text = chiffre1b
                            calctri.chiffre6.Text = chiffre4h
                        End If


                        calctri.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are replaced by "/" and locked, as in the other modes.
                If trd3 = 0 Then

                    calctri.chiffre3.Text = "/"
                    calctri.chiffre4.Text = "/"
                    calctri.resultat2.Text = "/"
                    calctri.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calctri.chiffre5.Text = "/"
                    calctri.chiffre6.Text = "/"
                    calctri.resultat3.Text = "/"
                    calctri.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    calctri.total.Text = "/"
                    calctri.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rule, added only for the rows that are
                ' shown.
                If chiffremultiple = 1 Then

                    calctri.m1.Text = nombrechiffre & " x"
                    calctri.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calctri.m3.Text = nombrechiffre & " x"
                        calctri.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calctri.m5.Text = nombrechiffre & " x"
                        calctri.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If
        ' Reached only when a mode snapped and no check rejected it, since every rejection ends
        ' the handler earlier. The running count of placed pieces goes up by one and is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If
      
        ' No anchor was close enough in any mode, so the piece goes back to triangle31_2's
        ' position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_1.Top = triangle31_2.Top
            triangle31_1.Left = triangle31_2.Left
        End If
    End Sub
End Class
