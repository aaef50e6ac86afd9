' Handles the release of the triangle5_3 control on Panel1 by trying to attach it to an already
' placed (disabled) triangle control. It tries three placements in a fixed priority: to the right
' of an anchor, then to its left, then above it. After snapping, it checks the neighbours the
' piece now touches, comparing couleur codes through couleur_triangle and reading their numbers
' through chiffrage. When the placement is accepted, it opens a calculseul form whose rows pair
' those numbers with this piece's own values (7, 8 and 6) under the sign chosen by operation. A
' refused drop puts the piece back at triangle5_2's position and leaves the compteurtriangle
' counter unchanged.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path ends in one of three ways: the piece is returned to triangle5_2's coordinates, or
    ''' it is snapped and disabled with a calculseul form shown and the counter raised, or a right
    ''' click swaps in triangle5_4. The handler shares many form-level fields with couleur_triangle
    ''' and chiffrage (couleur1, couleur, chiffre, chiffred, chiffreg, chiffreh), so the order in
    ''' which those fields are written before each call matters.
    ''' </summary>
    Private Sub triangle5_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_3.MouseUpEvent
        ' A right click shows triangle5_4 in place of this piece and brings it to the front so it
        ' is drawn above overlapping pieces. The matching below does not run.
        If e.button = 2 Then
            triangle5_3.Visible = False
            triangle5_4.Visible = True
            triangle5_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other non-right button also falls through to
        ' the matching below, so a middle-button release can place the piece.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they must be zeroed on every release. Each case
        ' uses three of them: trg records the anchor match, trd a side neighbour and trh a
        ' neighbour below. Their values decide which form rows are filled, whether the total box
        ' is enabled and whether the counter is incremented.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own three numbers. Each is paired with a neighbour's number in
        ' one form row: chiffre1g with the value found on the left, chiffre1d with the value found
        ' on the right, and chiffre1b with the value found below.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 6


        ' The loops generate 183 names (1 to 61, each with suffix 2, 4 or 6) and scan every Panel1
        ' control for each name. The cost therefore grows with 183 times the number of controls,
        ' and a name that matches no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only controls that are already disabled count as anchors, and only if
                        ' their Top lies more than one triangle1_1 height above socle1's Top.
                        ' Controls still enabled, or sitting lower than that line, are ignored as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix. For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The couleur tests that follow rely on couleur_triangle having just
                            ' run with this couleur1 value.
                            Call couleur_triangle()

                            ' The drop is accepted within 10 pixels of the slot 30 pixels to the
                            ' right of the anchor. Example: an anchor at Left 200, Top 100 gives a
                            ' slot at Left 230. A drop at Left 235, Top 95 differs by 5 and -5, so
                            ' it matches and is snapped to 230, 100.
                            If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 And triangle5_3.Left - (ctrl.Left + 30) <= 10 And triangle5_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 4 passes all three side tests in this handler,
                                ' while 1, 2 and 3 each pass only one of them. A mismatch near an
                                ' anchor ends the handler at once, so no form is shown and the
                                ' counter is unchanged.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage is called with the same entry name, and its
                                    ' chiffred result is kept as chiffre2d for the first form row.
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, which the neighbour and
                                    ' occupancy scans below compare with strict equality.
                                    ' Disabling the piece makes it pass the Enabled = False filter
                                    ' that all these scans use.
                                    triangle5_3.Top = ctrl.Top
                                    triangle5_3.Left = ctrl.Left + 30
                                    triangle5_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece is not re-enabled here. A snap made against an
                                    ' earlier matching control in this same scan therefore stays
                                    ' disabled.
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This second pass runs only after a right-side snap. It looks for a disabled control
        ' exactly 30 pixels further right on the same Top. An exact match is possible only because
        ' both positions were set by snapping.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is looked up with the "g" suffix, the opposite
                                ' side from the anchor's "d".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle5_3.Left + 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                    ' A couleur of 2 or 4 is accepted. Any other value undoes the
                                    ' whole placement: the piece is moved back and re-enabled,
                                    ' then the handler exits before any form or counter update.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is kept for the second form row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' This third pass looks for a disabled control exactly 53 pixels lower at the same Left.
        ' Its "h" entry must have a couleur of 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                ' Example: after a snap to Top 100, Left 230, only a control at
                                ' Top 153, Left 230 qualifies.
                                If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is the same field used by the second case. It
                                        ' feeds the third form row, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' The occupancy check scans names with suffix 1, 3 or 5. If one of those disabled controls
        ' already sits exactly on the snapped spot, the drop is refused. This exit also skips the
        ' form and the counter, even though trg1 and the neighbour flags were already set.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle5_3 itself has an odd
                            ' suffix and was just disabled. Without it, the piece would always
                            ' find itself at its own coordinates and refuse every drop.
                            If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                triangle5_3.Enabled = True
                                triangle5_3.Top = triangle5_2.Top
                                triangle5_3.Left = triangle5_2.Left
                                triangle5_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The form is built only when the right-side placement succeeded. Its first row always
        ' uses the anchor's number, while the second and third rows depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation picks the sign for every row: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            ' For any other value the operand and sign texts of this row are not written.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger number goes first so the exercise stays
                ' non-negative. Example: chiffre2d = 3 and chiffre1g = 7 gives "7 - 3".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int then gives 1
                ' or 2, which randomly orders the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same comparison as
                ' subtraction. Nothing here checks that the division comes out exact.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If
            ' The second row is filled only when a matching neighbour was found to the right of
            ' the snapped piece.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a matching control was found directly below the
            ' snapped piece.
            If trh1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no neighbour shows "/" in its operand boxes, and its result box gets "/"
            ' and is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With one or two
            ' extra rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets a label prefix built from
            ' nombrechiffre and " x". Labels for inactive rows are left as they are.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " " & "x"
                calcul1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " " & "x"
                    calcul1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " " & "x"
                    calcul1.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        ' The left-side placement is tried only when the right-side placement found no anchor. It
        ' mirrors that case, with the slot 30 pixels to the left of the anchor.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's entry is read with the "g" suffix, because
                                ' this piece sits on the anchor's other side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 gives a slot at Left
                                ' 170. A drop at Left 162 differs by -8, so it matches and is
                                ' snapped to 170, 100.
                                If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 And triangle5_3.Left - (ctrl.Left - 30) <= 10 And triangle5_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_3.Top = ctrl.Top
                                        triangle5_3.Left = ctrl.Left - 30
                                        triangle5_3.Enabled = False
                                        trg2 = 1
                                        ' This is the only place in the handler that writes
                                        ' gauche.
                                        gauche = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour pass looks exactly 30 pixels further left on the same Top. It needs a
            ' couleur of 1 or 4 on that control's "d" entry.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            ' chiffre3d feeds the second form row, paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below matches the first case: a control exactly 53 pixels lower at the
            ' same Left, whose "h" entry has a couleur of 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The same occupancy check as before. A disabled odd-suffixed control already at the
            ' snapped spot refuses the drop, and the exit skips the form and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then

                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The pairings mirror the right-side case: chiffre2g goes with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' This uses the same larger-first rule as in the first form. Example:
                    ' chiffre2g = 9 and chiffre1d = 8 gives "9 - 8".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If
                ' The second row appears only when a matching control was found further left.
                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row appears only when a matching control was found below.
                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The placeholder rules are the same as in the first form: "/" and a disabled
                ' result box for each missing row. The total box is disabled only when both rows
                ' are missing.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: rows one and two always get a label,
                ' and later rows only when their flag is 1.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " " & "x"
                    calcul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " " & "x"
                        calcul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " " & "x"
                        calcul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If


        ' Placement above an anchor is tried last, only when neither side placement found an
        ' anchor.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor here is the control below this piece, and its entry
                                ' is read with the "h" suffix.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The expression compares this piece's Top with ctrl.Top - 53.
                                ' Example: an anchor at Top 300, Left 200 gives a slot at Top 247,
                                ' Left 200. A drop at Top 250, Left 205 gives 3 and 5, so it
                                ' matches.
                                If triangle5_3.Top - ctrl.Top + 53 <= 10 And triangle5_3.Top - ctrl.Top + 53 >= -10 And triangle5_3.Left - ctrl.Left <= 10 And triangle5_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 pixels above the
                                        ' anchor, the same vertical spacing the other cases use
                                        ' for their below check.
                                        triangle5_3.Top = ctrl.Top - 53
                                        triangle5_3.Left = ctrl.Left
                                        triangle5_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour on the left must be exactly 30 pixels away on the same Top, with
            ' a couleur of 1 or 4 on its "d" entry.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The side neighbour on the right is checked with its "g" entry and a couleur of 2 or
            ' 4. It writes chiffre3g and sets the same trd3 flag as the left-neighbour pass.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle5_3.Left + 30 = ctrl3.Left And triangle5_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The occupancy check runs again with the same rule. A refused drop here also skips
            ' the form and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this form the first row pairs the anchor's number (chiffre2h) with chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' As in the other cases, the random order of the two factors comes from Int(2
                    ' * Rnd() + 1), which is either 1 or 2.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' The second row reads chiffre3d and pairs it with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If

                End If
                ' Missing rows get the same placeholders and disabled result boxes as in the other
                ' two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier labels follow the same per-row rule as in the other forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " " & "x"
                    calcul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " " & "x"
                        calcul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " " & "x"
                        calcul3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' No anchor was in range in any case, so the piece goes back to triangle5_2's position. It
        ' was never disabled, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_3.Top = triangle5_2.Top
            triangle5_3.Left = triangle5_2.Left
        End If
        ' The counter rises only for an accepted placement. Every refusal leaves the handler
        ' through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
